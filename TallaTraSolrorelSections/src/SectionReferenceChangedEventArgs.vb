''' <summary>
''' Immutable event data carrying a section reference's value before and after a change, both set
''' once by the constructor and exposed through read-only properties.
''' </summary>
Public Class SectionReferenceChangedEventArgs
    Inherits EventArgs

    Private _oldValue As String
    Private _newValue As String

    Public Sub New(ByVal oldValue As String, ByVal newValue As String)
        _oldValue = oldValue
        _newValue = newValue
    End Sub

    Public ReadOnly Property OldValue() As String
        Get
            Return _oldValue
        End Get
    End Property

    Public ReadOnly Property NewValue() As String
        Get
            Return _newValue
        End Get
    End Property


End Class
