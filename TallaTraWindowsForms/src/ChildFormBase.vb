Public Class ChildFormBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shows the form as a borderless child that fills parent; the parent's existing controls are
    ''' removed and disposed first.
    ''' </summary>
    Public Overloads Sub Show(ByVal parent As Control)

        Me.TopLevel = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

        With parent.Controls
            For i As Integer = .Count - 1 To 0 Step -1
                Dim old As Control = .Item(i)
                .RemoveAt(i)
                If old IsNot Me Then old.Dispose()
            Next
            .Add(Me)
        End With

        Me.Show()
        Me.Dock = System.Windows.Forms.DockStyle.Fill
    End Sub

End Class
