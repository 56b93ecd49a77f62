Partial Public Class DesignView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents dsu As TallaTra.Solrorel.Toolkit5.UserControls.DesignView.DesignSurface
    Friend WithEvents iml As System.Windows.Forms.ImageList
    Friend WithEvents btnZoomIn As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnZoomOut As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnZoomToObject As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnZoomBack As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnZoomForward As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbr As System.Windows.Forms.ToolBar

    Friend WithEvents btnZoomToPage As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnZoomToWindow As System.Windows.Forms.ToolBarButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DesignView))
        Me.iml = New System.Windows.Forms.ImageList(Me.components)
        Me.dsu = New TallaTra.Solrorel.Toolkit5.UserControls.DesignView.DesignSurface
        Me.btnZoomIn = New System.Windows.Forms.ToolBarButton
        Me.btnZoomOut = New System.Windows.Forms.ToolBarButton
        Me.btnZoomToPage = New System.Windows.Forms.ToolBarButton
        Me.btnZoomToObject = New System.Windows.Forms.ToolBarButton
        Me.btnZoomBack = New System.Windows.Forms.ToolBarButton
        Me.btnZoomForward = New System.Windows.Forms.ToolBarButton
        Me.Separator2 = New System.Windows.Forms.ToolBarButton
        Me.btnZoomToWindow = New System.Windows.Forms.ToolBarButton
        Me.tbr = New System.Windows.Forms.ToolBar
        Me.Separator1 = New System.Windows.Forms.ToolBarButton
        Me.Separator3 = New System.Windows.Forms.ToolBarButton
        Me.SuspendLayout()
        '
        'iml
        '
        Me.iml.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.iml.ImageSize = New System.Drawing.Size(24, 24)
        ' The seven toolbar images (zoom to window, in, out, page, selection, back, forward) are
        ' missing art: blank 24x24 placeholders stand in for the lost iml.ImageStream resource.
        For i As Integer = 1 To 7 : Me.iml.Images.Add(New System.Drawing.Bitmap(24, 24)) : Next
        Me.iml.TransparentColor = System.Drawing.Color.Teal
        '
        'dsu
        '
        Me.dsu.AutoScrollMinSize = New System.Drawing.Size(426, 551)
        Me.dsu.BackColor = System.Drawing.SystemColors.Window
        Me.dsu.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dsu.BottomMargin = 0
        Me.dsu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dsu.GridColor = System.Drawing.Color.LightBlue
        Me.dsu.GridLineWidth = 1
        Me.dsu.GridSize = 50.0!
        Me.dsu.LeftMargin = 0
        Me.dsu.Location = New System.Drawing.Point(0, 34)
        Me.dsu.Mode = TallaTra.Solrorel.Toolkit5.UserControls.DesignView.DesignSurface.SelectionMode.Select
        Me.dsu.Name = "dsu"
        Me.dsu.NonPrintingAreaColor = System.Drawing.Color.Gray
        Me.dsu.RightMargin = 0
        Me.dsu.ShowGrid = True
        Me.dsu.Size = New System.Drawing.Size(314, 172)
        Me.dsu.SurfaceBounds = New System.Drawing.Rectangle(0, 0, 850, 1100)
        Me.dsu.SurfaceVisible = False
        Me.dsu.TabIndex = 1
        Me.dsu.TopMargin = 0
        Me.dsu.Zoom = 0.5!
        '
        'btnZoomIn
        '
        Me.btnZoomIn.ImageIndex = 1
        '
        'btnZoomOut
        '
        Me.btnZoomOut.ImageIndex = 2
        '
        'btnZoomToPage
        '
        Me.btnZoomToPage.ImageIndex = 3
        '
        'btnZoomToObject
        '
        Me.btnZoomToObject.Enabled = False
        Me.btnZoomToObject.ImageIndex = 4
        '
        'btnZoomBack
        '
        Me.btnZoomBack.ImageIndex = 5
        '
        'btnZoomForward
        '
        Me.btnZoomForward.ImageIndex = 6
        '
        'Separator2
        '
        Me.Separator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnZoomToWindow
        '
        Me.btnZoomToWindow.ImageIndex = 0
        Me.btnZoomToWindow.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'tbr
        '
        Me.tbr.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.tbr.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbr.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnZoomToWindow, Me.Separator1, Me.btnZoomIn, Me.btnZoomOut, Me.Separator2, Me.btnZoomToPage, Me.btnZoomToObject, Me.Separator3, Me.btnZoomBack, Me.btnZoomForward})
        Me.tbr.ButtonSize = New System.Drawing.Size(24, 24)
        Me.tbr.Divider = False
        Me.tbr.DropDownArrows = True
        Me.tbr.ImageList = Me.iml
        Me.tbr.Location = New System.Drawing.Point(0, 0)
        Me.tbr.Name = "tbr"
        Me.tbr.ShowToolTips = True
        Me.tbr.Size = New System.Drawing.Size(314, 34)
        Me.tbr.TabIndex = 0
        '
        'Separator1
        '
        Me.Separator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'Separator3
        '
        Me.Separator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'DesignView
        '
        Me.Controls.Add(Me.dsu)
        Me.Controls.Add(Me.tbr)
        Me.Name = "DesignView"
        Me.Size = New System.Drawing.Size(314, 206)
        Me.ResumeLayout(False)

    End Sub

End Class
