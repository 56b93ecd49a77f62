Partial Class PropertyView
	Inherits ChildFormBase

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents pgr As System.Windows.Forms.PropertyGrid
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.pgr = New System.Windows.Forms.PropertyGrid
		Me.SuspendLayout()
		'
		'pgr
		'
		Me.pgr.CommandsVisibleIfAvailable = True
		Me.pgr.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pgr.LargeButtons = False
		Me.pgr.LineColor = System.Drawing.SystemColors.ScrollBar
		Me.pgr.Location = New System.Drawing.Point(0, 0)
		Me.pgr.Name = "pgr"
		Me.pgr.Size = New System.Drawing.Size(292, 266)
		Me.pgr.TabIndex = 0
		Me.pgr.Text = "pgr"
		Me.pgr.ViewBackColor = System.Drawing.SystemColors.Window
		Me.pgr.ViewForeColor = System.Drawing.SystemColors.WindowText
		'
		'PropertyView
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 266)
		Me.Controls.Add(Me.pgr)
		Me.Name = "PropertyGrid"
		Me.Text = "Property Grid"
		Me.ResumeLayout(False)

	End Sub

End Class
