''' <summary>
''' A base form whose layout is built by three overridable steps that the constructor calls in
''' order: toolbar, tab control, then status bar, with pbr created just before the status bar step.
''' ExplorerClientSize and ExplorerRectangle give the area between tbr and stb. Load records that
''' area's size, and each Resize scales tvw by the ratio of the new area to the recorded one. For
''' example, if the area grows from 400 to 600 px tall, a 200-px tvw becomes 300 px. The recorded
''' size is updated only when the scaled size stays positive.
''' </summary>
Public Class ExplorerFormBase

	Public Sub New()
		MyBase.New()

		InitializeComponent()

		InitializeToolbar()
		InitializeTabControl()
		Me.pbr = New System.Windows.Forms.ProgressBar
		InitializeStatusBar()

	End Sub

	Protected WithEvents pbr As System.Windows.Forms.ProgressBar

	Protected ReadOnly Property ExplorerClientSize() As System.Drawing.Size
		Get
			Return New Size(Me.ClientSize.Width, Me.ClientSize.Height - (Me.tbr.Height + Me.stb.Height))
		End Get
	End Property

	Protected ReadOnly Property ExplorerRectangle() As System.Drawing.Rectangle
		Get
			Return New Rectangle(0, Me.tbr.Bottom, Me.ClientSize.Width, Me.ClientSize.Height - (Me.tbr.Height + Me.stb.Height))
		End Get
	End Property

	Protected Overridable Sub InitializeToolbar()

	End Sub

	Protected Overridable Sub InitializeTabControl()

	End Sub

	Protected Overridable Sub InitializeStatusBar()

	End Sub

	Private _lastExplorerClientHeight As Integer
	Private _lastExplorerClientWidth As Integer

	Private Sub ExplorerFormBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me._lastExplorerClientHeight = ExplorerClientSize.Height
		Me._lastExplorerClientWidth = ExplorerClientSize.Width
	End Sub

	Private Sub ExplorerFormBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		If _lastExplorerClientHeight > 0 Then
			Dim ratioCh As Double = ExplorerClientSize.Height / _lastExplorerClientHeight
			If CInt(tvw.Height * ratioCh) > 0 Then
				tvw.Height = CInt(tvw.Height * ratioCh)
				_lastExplorerClientHeight = ExplorerClientSize.Height
			End If
		End If

		If Me._lastExplorerClientWidth > 0 Then
			Dim ratioCw As Double = ExplorerClientSize.Width / _lastExplorerClientWidth
			If CInt(tvw.Width * ratioCw) > 0 Then
				tvw.Width = CInt(tvw.Width * ratioCw)
				_lastExplorerClientWidth = ExplorerClientSize.Width
			End If
		End If

	End Sub
End Class
