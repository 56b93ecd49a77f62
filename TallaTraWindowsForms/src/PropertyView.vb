Public Class PropertyView

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Property SelectedObject() As Object
		Get
			Return Me.pgr.SelectedObject
		End Get
		Set(ByVal Value As Object)
			Me.pgr.SelectedObject = Value
		End Set
	End Property

	''' <summary>
	''' A grid item must be selected, and label must name one of its siblings; that property is then
	''' reset.
	''' </summary>
	Sub ResetProperty(ByVal label As String)
		Me.pgr.SelectedGridItem.Parent.GridItems(label).Select()
		Me.pgr.ResetSelectedProperty()
	End Sub
End Class
