' TallaTra.ComponentModel is declared here, in this part, so that part 005 (which writes
' ComponentModel.X for System.ComponentModel) never sees it.
Namespace Global.TallaTra.ComponentModel

    Public Delegate Sub PositionChangedEvent(ByVal sender As Object, ByVal e As PositionChangedEventArgs)

    Public Class PositionChangedEventArgs
        Inherits EventArgs

        Private _newPosition As Integer

        Public Sub New(ByVal newPosition As Integer)
            _newPosition = newPosition
        End Sub

        Public ReadOnly Property NewPosition() As Integer
            Get
                Return _newPosition
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A list of entries with a current position that can step back and forward.
    ''' </summary>
    Public MustInherit Class HistoryBase
        Inherits CollectionBase

        Public Event PositionChanged As PositionChangedEvent

        Private _position As Integer = -1

        ''' <summary>
        ''' Appends value and makes it the current entry.
        ''' </summary>
        Public Sub Add(ByVal value As Object)
            List.Add(value)
            SetPosition(List.Count - 1)
        End Sub

        ''' <summary>
        ''' The entry at the current position, or Nothing when the history is empty.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                If _position < 0 Then Return Nothing
                Return List(_position)
            End Get
        End Property

        Public Function MovePrevious() As Boolean
            If _position <= 0 Then Return False
            SetPosition(_position - 1)
            Return True
        End Function

        Public Function MoveNext() As Boolean
            If _position >= List.Count - 1 Then Return False
            SetPosition(_position + 1)
            Return True
        End Function

        Protected Overrides Sub OnClearComplete()
            _position = -1
        End Sub

        Private Sub SetPosition(ByVal position As Integer)
            _position = position
            RaiseEvent PositionChanged(Me, New PositionChangedEventArgs(position))
        End Sub
    End Class

End Namespace
