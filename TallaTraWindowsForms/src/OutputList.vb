Public Class OutputList

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Sub Clear()
		Me.lstOutput.Items.Clear()
	End Sub

	''' <summary>
	''' Each call adds one line at the end of the list.
	''' </summary>
	Sub AddItem(ByVal text As String)
		Me.lstOutput.Items.Add(text)
	End Sub
End Class
