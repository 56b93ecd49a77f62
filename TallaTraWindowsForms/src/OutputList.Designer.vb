Partial Class OutputList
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
	Friend WithEvents lstOutput As System.Windows.Forms.ListBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lstOutput = New System.Windows.Forms.ListBox
		Me.SuspendLayout()
		'
		'lstOutput
		'
		Me.lstOutput.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lstOutput.IntegralHeight = False
		Me.lstOutput.Location = New System.Drawing.Point(0, 0)
		Me.lstOutput.Name = "lstOutput"
		Me.lstOutput.Size = New System.Drawing.Size(292, 266)
		Me.lstOutput.TabIndex = 5
		'
		'OutputList
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 266)
		Me.Controls.Add(Me.lstOutput)
		Me.Name = "OutputList"
		Me.Text = "Output List"
		Me.ResumeLayout(False)

	End Sub

End Class
