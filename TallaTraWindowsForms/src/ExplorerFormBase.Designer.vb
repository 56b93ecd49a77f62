Partial Class ExplorerFormBase
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Protected WithEvents pnl As System.Windows.Forms.Panel
	Protected WithEvents splVertical As System.Windows.Forms.Splitter
	Protected WithEvents imlToolbarImages As System.Windows.Forms.ImageList

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Protected WithEvents tvw As System.Windows.Forms.TreeView
	Protected WithEvents splHorizontal As System.Windows.Forms.Splitter
	Protected WithEvents tbr As System.Windows.Forms.ToolBar
	Protected WithEvents stb As System.Windows.Forms.StatusBar
	Protected WithEvents tab As System.Windows.Forms.TabControl
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.pnl = New System.Windows.Forms.Panel
		Me.splVertical = New System.Windows.Forms.Splitter
		Me.imlToolbarImages = New System.Windows.Forms.ImageList(Me.components)
		Me.tvw = New System.Windows.Forms.TreeView
		Me.splHorizontal = New System.Windows.Forms.Splitter
		Me.tbr = New System.Windows.Forms.ToolBar
		Me.tab = New System.Windows.Forms.TabControl
		Me.stb = New System.Windows.Forms.StatusBar
		Me.SuspendLayout()
		'
		'pnl
		'
		Me.pnl.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnl.Location = New System.Drawing.Point(259, 42)
		Me.pnl.Name = "pnl"
		Me.pnl.Size = New System.Drawing.Size(277, 178)
		Me.pnl.TabIndex = 18
		'
		'splVertical
		'
		Me.splVertical.Location = New System.Drawing.Point(256, 42)
		Me.splVertical.Name = "splVertical"
		Me.splVertical.Size = New System.Drawing.Size(3, 178)
		Me.splVertical.TabIndex = 15
		Me.splVertical.TabStop = False
		'
		'imlToolbarImages
		'
		Me.imlToolbarImages.ImageSize = New System.Drawing.Size(16, 16)
		Me.imlToolbarImages.TransparentColor = System.Drawing.Color.Red
		'
		'tvw
		'
		Me.tvw.Dock = System.Windows.Forms.DockStyle.Left
		Me.tvw.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvw.HideSelection = False
		Me.tvw.ImageIndex = -1
		Me.tvw.Location = New System.Drawing.Point(0, 42)
		Me.tvw.Name = "tvw"
		Me.tvw.SelectedImageIndex = -1
		Me.tvw.Size = New System.Drawing.Size(256, 178)
		Me.tvw.TabIndex = 13
		'
		'splHorizontal
		'
		Me.splHorizontal.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.splHorizontal.Location = New System.Drawing.Point(0, 220)
		Me.splHorizontal.Name = "splHorizontal"
		Me.splHorizontal.Size = New System.Drawing.Size(536, 3)
		Me.splHorizontal.TabIndex = 14
		Me.splHorizontal.TabStop = False
		'
		'tbr
		'
		Me.tbr.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
		Me.tbr.DropDownArrows = True
		Me.tbr.ImageList = Me.imlToolbarImages
		Me.tbr.Location = New System.Drawing.Point(0, 0)
		Me.tbr.Name = "tbr"
		Me.tbr.ShowToolTips = True
		Me.tbr.Size = New System.Drawing.Size(536, 42)
		Me.tbr.TabIndex = 12
		'
		'tab
		'
		Me.tab.Alignment = System.Windows.Forms.TabAlignment.Bottom
		Me.tab.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.tab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tab.HotTrack = True
		Me.tab.Location = New System.Drawing.Point(0, 223)
		Me.tab.Name = "tab"
		Me.tab.SelectedIndex = 0
		Me.tab.Size = New System.Drawing.Size(536, 184)
		Me.tab.TabIndex = 17
		'
		'stb
		'
		Me.stb.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.stb.Location = New System.Drawing.Point(0, 407)
		Me.stb.Name = "stb"
		Me.stb.Size = New System.Drawing.Size(536, 23)
		Me.stb.TabIndex = 16
		Me.stb.Text = "StatusBar1"
		'
		'ExplorerFormBase
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(536, 430)
		Me.Controls.Add(Me.pnl)
		Me.Controls.Add(Me.splVertical)
		Me.Controls.Add(Me.tvw)
		Me.Controls.Add(Me.splHorizontal)
		Me.Controls.Add(Me.tbr)
		Me.Controls.Add(Me.tab)
		Me.Controls.Add(Me.stb)
		Me.Name = "ExplorerFormBase"
		Me.Text = "ExplorerFormBase"
		Me.ResumeLayout(False)

	End Sub

End Class
