' Carries the row number and column style of a grid cell whose committed value changed to handlers
' of the matching delegate; both are set by the constructor and can only be read afterwards.
Option Explicit On 


Public Delegate Sub DataGridColumnCommittedEventHandler(ByVal sender As Object, ByVal e As DataGridColumnCommittedEventArgs)

Public Class DataGridColumnCommittedEventArgs
    Inherits EventArgs

    Private _row As Integer
    Private _datagridColumn As DataGridColumnStyle

    Public Sub New(ByVal row As Integer, ByVal dataGridColumn As DataGridColumnStyle)

        Me._datagridColumn = dataGridColumn
        _row = row

    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return Me._row
        End Get
    End Property

    Public ReadOnly Property DataGridColumn() As DataGridColumnStyle
        Get
            Return Me._datagridColumn
        End Get
    End Property

End Class
