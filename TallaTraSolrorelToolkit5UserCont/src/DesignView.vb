' Wraps a design surface (dsu) and a toolbar (tbr) in one user control. Most public properties and
' methods pass straight through to dsu, and dsu's events are raised again from this control. The
' handlers here keep the toolbar buttons' Enabled and Pushed states in step with dsu's selection,
' zoom level, zoom history and mode. Toolbar clicks and command keys both go through
' HandleToolbarClick or act on dsu directly. Buttons are found by position through ToolBarButtons,
' so that enum must match the order of tbr.Buttons.
Imports TallaTra.Solrorel.Toolkit5.UserControls.DesignView.Objects
Imports TallaTra.Solrorel.Toolkit5.UserControls.DesignView.Objects.Graphical

<System.ComponentModel.ToolboxItem(True)> Partial Public Class DesignView

    ''' <summary>
    ''' InitializeComponent must run before any proxy or handler below is used, because they all
    ''' reach dsu or tbr.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Member variables "
    ''' <summary>
    ''' Holds the last value given to Toolbar. Because the setter only acts on a different value,
    ''' setting Top before any other value changes nothing on tbr.
    ''' </summary>
    Private m_toolBar As System.Windows.Forms.DockStyle = DockStyle.Top
#End Region

#Region " Proxies for DesignSurface "
    ''' <summary>
    ''' These proxies store nothing in this control. Each get and set reads or writes dsu, so the
    ''' value lives only in the design surface.
    ''' </summary>
    Public Overridable Property SurfaceVisible() As Boolean
        Get
            Return dsu.SurfaceVisible
        End Get
        Set(ByVal Value As Boolean)
            dsu.SurfaceVisible = Value
        End Set
    End Property
    Public Overridable Property SurfaceBounds() As Rectangle
        Get
            Return dsu.SurfaceBounds
        End Get
        Set(ByVal Value As Rectangle)
            dsu.SurfaceBounds = Value
        End Set
    End Property
    Public Property LeftMargin() As Integer
        Get
            Return dsu.LeftMargin
        End Get
        Set(ByVal Value As Integer)
            dsu.LeftMargin = Value
        End Set
    End Property
    Public Property RightMargin() As Integer
        Get
            Return dsu.RightMargin
        End Get
        Set(ByVal Value As Integer)
            dsu.RightMargin = Value
        End Set
    End Property
    Public Property TopMargin() As Integer
        Get
            Return dsu.TopMargin
        End Get
        Set(ByVal Value As Integer)
            dsu.TopMargin = Value
        End Set
    End Property
    Public Property BottomMargin() As Integer
        Get
            Return dsu.BottomMargin
        End Get
        Set(ByVal Value As Integer)
            dsu.BottomMargin = Value
        End Set
    End Property
    Public Property Zoom() As Single
        Get
            Return dsu.Zoom
        End Get
        Set(ByVal Value As Single)
            dsu.Zoom = Value
        End Set
    End Property
    ''' <summary>
    ''' Has no setter here, unlike Objects below, which can be replaced as a whole through dsu.
    ''' </summary>
    Public Overridable ReadOnly Property DrawingObjects() As GraphicObjects
        Get
            Return dsu.DrawingObjects
        End Get
    End Property
    Public Overridable Property ShowGrid() As Boolean
        Get
            Return dsu.ShowGrid
        End Get
        Set(ByVal Value As Boolean)
            dsu.ShowGrid = Value
        End Set
    End Property
    Public Overridable Property GridColor() As Color
        Get
            Return dsu.GridColor
        End Get
        Set(ByVal Value As Color)
            dsu.GridColor = Value
        End Set
    End Property
    Public Overridable Property NonPrintingAreaColor() As Color
        Get
            Return dsu.NonPrintingAreaColor
        End Get
        Set(ByVal Value As Color)
            dsu.NonPrintingAreaColor = Value
        End Set
    End Property
    Public Overridable Property GridLineWidth() As Integer
        Get
            Return dsu.GridLineWidth
        End Get
        Set(ByVal Value As Integer)
            dsu.GridLineWidth = Value
        End Set
    End Property
    Public Overridable Property GridSize() As Single
        Get
            Return dsu.GridSize
        End Get
        Set(ByVal Value As Single)
            dsu.GridSize = Value
        End Set
    End Property
    Public Property Objects() As GraphicObjects
        Get
            Return dsu.Objects
        End Get
        Set(ByVal Value As GraphicObjects)
            dsu.Objects = Value
        End Set
    End Property
    Public Property SelectedObjects() As GraphicObjects
        Get
            Return dsu.SelectedObjects
        End Get
        Set(ByVal Value As GraphicObjects)
            dsu.SelectedObjects = Value
        End Set
    End Property
    Public Property SelectedObject() As GraphicObject
        Get
            Return dsu.SelectedObject
        End Get
        Set(ByVal Value As GraphicObject)
            dsu.SelectedObject = Value
        End Set
    End Property
    ''' <summary>
    ''' None only hides tbr and keeps its old Dock. Any other value both docks and shows it. For
    ''' example, setting Left, then None, then Left again docks it Left, hides it, then shows it
    ''' once more, because None and Left differ.
    ''' </summary>
    Public Property Toolbar() As System.Windows.Forms.DockStyle
        Get
            Return Me.m_toolBar
        End Get
        Set(ByVal Value As System.Windows.Forms.DockStyle)
            ' Only act when the value changes.
            If Value <> Me.m_toolBar Then
                ' Save the value.
                Me.m_toolBar = Value

                Select Case m_toolBar
                    Case DockStyle.None
                        ' Make the toolbar invisible.
                        Me.tbr.Visible = False

                    Case Else
                        ' Set the docking style.
                        Me.tbr.Dock = Me.m_toolBar

                        ' Make the toolbar visible.
                        Me.tbr.Visible = True
                End Select

                ' Repaint the control.
                Me.Refresh()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Callers get tbr itself. Inserting buttons ahead of existing ones would shift the positions
    ''' that ToolBarButtons relies on.
    ''' </summary>
    Public ReadOnly Property ToolbarControl() As System.Windows.Forms.ToolBar
        Get
            ' Return the toolbar control.
            Return Me.tbr
        End Get
    End Property
    ''' <summary>
    ''' The four Find methods hand their tag or tags to dsu and return its result unchanged.
    ''' </summary>
    Public Function FindAnyObjectWithTag(ByVal tag As Object) As GraphicObject
        Return Me.dsu.FindAnyObjectWithTag(tag)
    End Function
    Public Function FindVisibleObjectWithTag(ByVal tag As Object) As GraphicObject
        Return Me.dsu.FindVisibleObjectWithTag(tag)
    End Function
    Public Function FindAnyObjectsWithTags(ByVal tags() As Object) As GraphicObjects
        Return Me.dsu.FindAnyObjectsWithTags(tags)
    End Function
    Public Function FindVisibleObjectsWithTags(ByVal tags() As Object) As GraphicObjects
        Return Me.dsu.FindVisibleObjectsWithTags(tags)
    End Function

    Public Sub DeleteSelectedObject()
        dsu.DeleteSelectedObject()
    End Sub
    ''' <summary>
    ''' This overload always asks dsu to invalidate itself after deleting.
    ''' </summary>
    Public Sub DeleteAllObjects()
        dsu.DeleteAllObjects(True)
    End Sub
    ''' <summary>
    ''' Pass False to skip the repaint, for example when more changes follow before the surface is
    ''' drawn.
    ''' </summary>
    Public Sub DeleteAllObjects(ByVal invalidateDesignSurface As Boolean)
        dsu.DeleteAllObjects(invalidateDesignSurface)
    End Sub
    Public Sub InvalidateDesignSurface()
        dsu.Invalidate()
    End Sub
    Public Sub ZoomAll()
        dsu.ZoomAll()
    End Sub
    Public Sub ZoomToRectangle(ByVal rect As Rectangle)
        dsu.ZoomToRectangle(rect)
    End Sub
    Public Sub ZoomHeight()
        dsu.ZoomHeight()
    End Sub
    Public Sub ZoomWidth()
        dsu.ZoomWidth()
    End Sub
#End Region

    'Events
#Region " Events "
    ''' <summary>
    ''' These events are raised only from the dsu handlers below. Their sender is dsu's sender, not
    ''' this control.
    ''' </summary>
    Public Event MoveComplete(ByVal sender As Object, ByRef e As MoveCompleteEventArgs)
    Public Event ObjectMoving(ByVal sender As Object, ByRef e As ObjectMovingEventArgs)
    Public Event HighlightChanged(ByVal sender As Object, ByVal e As HighlightChangedEventArgs)
    Public Event SelectionsChanged(ByVal sender As Object, ByVal e As SelectionsChangedEventArgs)
    Public Event StatusUpdate(ByVal sender As Object, ByVal e As StatusUpdateEventArgs)
    Public Event ObjectsMoved(ByVal sender As Object, ByRef e As ObjectsMovedEventArgs)
    Public Event SelectionChanging(ByVal sender As Object, ByVal e As SelectionChangingEventArgs)
    ''' <summary>
    ''' Shadows hides Control.MouseDown. Subscribers through a DesignView reference get clicks on
    ''' the surface, but a handler attached through a Control-typed reference gets the base event
    ''' instead.
    ''' </summary>
    Public Shadows Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
#End Region

#Region " Event Handlers "

    Private Sub dsu_StatusUpdate(ByVal sender As Object, ByVal e As StatusUpdateEventArgs) Handles dsu.StatusUpdate

        RaiseEvent StatusUpdate(sender, e)
    End Sub
    Private Sub dsu_SelectionChanging(ByVal sender As Object, ByVal e As SelectionChangingEventArgs) Handles dsu.SelectionChanging

        RaiseEvent SelectionChanging(sender, e)
    End Sub
    ''' <summary>
    ''' Zoom to Selected Object(s) is enabled only while at least one object is selected. The check
    ''' runs before the event is passed on, so subscribers already see the updated button.
    ''' </summary>
    Private Sub dsu_SelectionsChanged(ByVal sender As Object, ByVal e As SelectionsChangedEventArgs) Handles dsu.SelectionsChanged
        If e.SelectedObjects.Count = 0 Then
            Me.tbr.Buttons(ToolBarButtons.btnZoomToObject).Enabled = False
        Else
            Me.tbr.Buttons(ToolBarButtons.btnZoomToObject).Enabled = True
        End If

        RaiseEvent SelectionsChanged(sender, e)
    End Sub
    Private Sub dsu_HighlightChanged(ByVal sender As Object, ByVal e As HighlightChangedEventArgs) Handles dsu.HighlightChanged

        RaiseEvent HighlightChanged(sender, e)
    End Sub
    Private Sub dsu_ObjectMoving(ByVal sender As Object, ByRef e As ObjectMovingEventArgs) Handles dsu.ObjectMoving

        RaiseEvent ObjectMoving(sender, e)
    End Sub
    Private Sub dsu_ObjectsMoved(ByVal sender As Object, ByRef e As ObjectsMovedEventArgs) Handles dsu.ObjectsMoved

        RaiseEvent ObjectsMoved(sender, e)
    End Sub
    Private Sub dsu_MoveComplete(ByVal sender As Object, ByRef e As MoveCompleteEventArgs) Handles dsu.MoveComplete

        RaiseEvent MoveComplete(sender, e)
    End Sub
    Private Sub dsu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dsu.MouseDown

        RaiseEvent MouseDown(sender, e)
    End Sub
    ''' <summary>
    ''' The border is drawn by Windows from the window styles. Fixed3D adds the Win32 client-edge
    ''' extended style (0x200), FixedSingle adds WS_BORDER (0x800000), and None adds nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim p As CreateParams = MyBase.CreateParams
            Select Case m_borderStyle
                Case BorderStyle.Fixed3D
                    p.ExStyle = p.ExStyle Or &H200
                Case BorderStyle.FixedSingle
                    p.Style = p.Style Or &H800000
            End Select
            Return p
        End Get
    End Property
    ''' <summary>
    ''' Starts as BorderStyle.None, the enum's zero value, so no border style is added until the
    ''' property is set.
    ''' </summary>
    Dim m_borderStyle As BorderStyle

    <System.ComponentModel.Category("Appearance")> Public Property BorderStyle() As BorderStyle
        Get
            Return m_borderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            ' Window styles are read only when the handle is created. RecreateHandle makes
            ' CreateParams run again with the new value.
            If Value <> m_borderStyle Then
                m_borderStyle = Value
                RecreateHandle()
            End If
        End Set
    End Property

    ''' <summary>
    ''' keyData includes modifiers, so only the exact combinations below match. Shift+Right, for
    ''' instance, falls through to the base class. Returning True consumes the key so it does not
    ''' reach other controls.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            ' Ctrl with the minus key and Ctrl with the plus/equals key share code with the
            ' toolbar's zoom buttons.
            Case Keys.OemMinus Or Keys.Control
                HandleToolbarClick(ToolBarButtons.btnZoomOut)
                Return True
            Case Keys.Oemplus Or Keys.Control
                HandleToolbarClick(ToolBarButtons.btnZoomIn)
                Return True
            ' With a selection, arrows move the selected objects one unit. Without one, they
            ' scroll dsu by one pixel.
            Case Keys.Right
                If dsu.SelectedObjects.Count <> 0 Then
                    dsu.MoveObjects(1, 0)
                Else
                    ' AutoScrollPosition reads back negative offsets but is set with positive
                    ' ones, hence the negation. For example, X reads -40, and 0 - (-40 - 1) = 41,
                    ' scrolling one pixel further right.
                    dsu.AutoScrollPosition = New Point(0 - (dsu.AutoScrollPosition.X - 1), 0 - dsu.AutoScrollPosition.Y)
                End If

                Return True
            Case Keys.Left
                If dsu.SelectedObjects.Count <> 0 Then
                    dsu.MoveObjects(-1, 0)
                Else
                    ' With X reading -40, 0 - (-40 + 1) = 39, so the view moves one pixel back to
                    ' the left.
                    dsu.AutoScrollPosition = New Point(0 - (dsu.AutoScrollPosition.X + 1), 0 - dsu.AutoScrollPosition.Y)
                End If
                Return True
            Case Keys.Up
                If dsu.SelectedObjects.Count <> 0 Then
                    dsu.MoveObjects(0, -1)
                Else
                    ' With Y reading -40, the new offset is 39, one pixel nearer the top.
                    dsu.AutoScrollPosition = New Point(0 - dsu.AutoScrollPosition.X, 0 - (dsu.AutoScrollPosition.Y + 1))
                End If

                Return True
            Case Keys.Down
                If dsu.SelectedObjects.Count <> 0 Then
                    dsu.MoveObjects(0, 1)
                Else
                    dsu.AutoScrollPosition = New Point(0 - dsu.AutoScrollPosition.X, 0 - (dsu.AutoScrollPosition.Y - 1))
                End If

                Return True
            ' Paging moves a selection 5 units. Without a selection it scrolls by this control's
            ' client height minus 5, which includes the toolbar's area.
            Case Keys.PageDown
                If dsu.SelectedObjects.Count <> 0 Then
                    dsu.MoveObjects(0, 5)
                Else
                    ' For a client height of 300 and Y reading -40, 0 - (-40 - 295) = 335, so the
                    ' view scrolls 295 pixels down.
                    dsu.AutoScrollPosition = New Point(0 - dsu.AutoScrollPosition.X, 0 - (dsu.AutoScrollPosition.Y - (Me.ClientRectangle.Height - 5)))
                End If

                Return True
            Case Keys.PageUp
                If dsu.SelectedObjects.Count <> 0 Then
                    dsu.MoveObjects(0, -5)
                Else
                    dsu.AutoScrollPosition = New Point(0 - dsu.AutoScrollPosition.X, 0 - (dsu.AutoScrollPosition.Y + (Me.ClientRectangle.Height - 5)))
                End If

                Return True

        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub tbr_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbr.ButtonClick
        ' The clicked button's position in tbr.Buttons is cast to ToolBarButtons. Positions with
        ' no enum name match no case in HandleToolbarClick and do nothing.
        HandleToolbarClick(CType(Me.tbr.Buttons.IndexOf(e.Button), ToolBarButtons))
    End Sub

    ''' <summary>
    ''' The shortcuts named in these tooltips are the ones ProcessCmdKey handles.
    ''' </summary>
    Private Sub DesignView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tbr.Buttons(ToolBarButtons.btnZoomToWindow).ToolTipText = "Zoom to Window"
        tbr.Buttons(ToolBarButtons.btnZoomIn).ToolTipText = "Zoom In (Ctrl++)"
        tbr.Buttons(ToolBarButtons.btnZoomOut).ToolTipText = "Zoom Out (Ctrl+-)"
        tbr.Buttons(ToolBarButtons.btnZoomToPage).ToolTipText = "Zoom to Page"
        tbr.Buttons(ToolBarButtons.btnZoomToObject).ToolTipText = "Zoom to Selected Object(s)"
        tbr.Buttons(ToolBarButtons.btnZoomBack).ToolTipText = "Back to Previous Zoom"
        tbr.Buttons(ToolBarButtons.btnZoomForward).ToolTipText = "Forward to Next Zoom"
    End Sub

    ''' <summary>
    ''' Back is enabled unless the position is 0, and Forward unless it is the last entry. For
    ''' example, with 3 entries, position 2 gives Back on and Forward off, position 0 gives Back off
    ''' and Forward on, and position 1 enables both. A single entry at 0 disables both.
    ''' </summary>
    Private Sub dsu_ZoomHistoryPositionChanged(ByVal sender As Object, ByVal e As TallaTra.ComponentModel.PositionChangedEventArgs) Handles dsu.ZoomHistoryPositionChanged
        If e.NewPosition = dsu.ZoomHistory.Count - 1 AndAlso e.NewPosition <> 0 Then
            tbr.Buttons(ToolBarButtons.btnZoomForward).Enabled = False
            tbr.Buttons(ToolBarButtons.btnZoomBack).Enabled = True
        ElseIf e.NewPosition = dsu.ZoomHistory.Count - 1 AndAlso e.NewPosition = 0 Then
            tbr.Buttons(ToolBarButtons.btnZoomForward).Enabled = False
            tbr.Buttons(ToolBarButtons.btnZoomBack).Enabled = False
        ElseIf (e.NewPosition = 0 AndAlso dsu.ZoomHistory.Count > 0) Then
            tbr.Buttons(ToolBarButtons.btnZoomForward).Enabled = True
            tbr.Buttons(ToolBarButtons.btnZoomBack).Enabled = False
        Else
            tbr.Buttons(ToolBarButtons.btnZoomForward).Enabled = True
            tbr.Buttons(ToolBarButtons.btnZoomBack).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Zoom Out is disabled only when the level equals exactly 0.001F, the step the zoom buttons
    ''' add and subtract.
    ''' </summary>
    Private Sub dsu_Zooming(ByVal sender As Object, ByVal e As ZoomingEventArgs) Handles dsu.Zooming
        If Not Me.tbr Is Nothing Then
            If e.ZoomLevel = 0.001F Then
                Me.tbr.Buttons(ToolBarButtons.btnZoomOut).Enabled = False
            Else
                If Me.tbr.Buttons.Count >= 3 Then
                    Me.tbr.Buttons(ToolBarButtons.btnZoomOut).Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors dsu's mode into the Zoom to Window toggle, so the button stays right when the mode
    ''' changes without a click.
    ''' </summary>
    Private Sub dsu_ModeChanged(ByVal sender As Object, ByVal e As ModeChangedEventArgs) Handles dsu.ModeChanged
        If e.Mode = DesignSurface.SelectionMode.Select Then
            Me.tbr.Buttons(ToolBarButtons.btnZoomToWindow).Pushed = False
        Else
            Me.tbr.Buttons(ToolBarButtons.btnZoomToWindow).Pushed = True
        End If
    End Sub
#End Region

#Region " Selection Methods "
    ''' <summary>
    ''' Each value is the button's position in tbr.Buttons. Positions 1, 4 and 7 have no name here,
    ''' so the values must follow any reordering of the buttons.
    ''' </summary>
    Private Enum ToolBarButtons
        btnZoomToWindow = 0
        btnZoomIn = 2
        btnZoomOut = 3
        btnZoomToPage = 5
        btnZoomToObject = 6
        btnZoomBack = 8
        btnZoomForward = 9
    End Enum
#End Region

#Region " Zoom Methods "
    ''' <summary>
    ''' Called both from tbr_ButtonClick and from ProcessCmdKey, so a key shortcut behaves like the
    ''' matching button.
    ''' </summary>
    Private Sub HandleToolbarClick(ByVal e As ToolBarButtons)
        Select Case e
            Case ToolBarButtons.btnZoomToWindow
                ' The button's Pushed state decides the mode: pushed selects Zoom mode, otherwise
                ' Select mode.
                If Me.tbr.Buttons(ToolBarButtons.btnZoomToWindow).Pushed = True Then
                    Me.dsu.Mode = DesignSurface.SelectionMode.Zoom
                Else
                    Me.dsu.Mode = DesignSurface.SelectionMode.Select
                End If

            Case ToolBarButtons.btnZoomToPage
                dsu.ZoomAll()

            Case ToolBarButtons.btnZoomIn
                With dsu
                    ' Adds one 0.001F step, for example from 0.010 to 0.011. The new zoom and
                    ' scroll position are recorded after the change, so the history entry holds
                    ' the state being moved to.
                    .Zoom += 0.001F
                    dsu.Invalidate()
                    .ZoomHistory.Add(.Zoom, .AutoScrollPosition)
                End With

            Case ToolBarButtons.btnZoomOut
                With dsu
                    ' Zoom out mirrors zoom in: it subtracts one 0.001F step, repaints, and
                    ' records the resulting zoom and scroll position.
                    .Zoom -= 0.001F
                    dsu.Invalidate()

                    .ZoomHistory.Add(.Zoom, .AutoScrollPosition)
                End With

            Case ToolBarButtons.btnZoomToObject
                dsu.ZoomObject()

            Case ToolBarButtons.btnZoomBack
                With dsu
                    ' MovePrevious returns False at the first entry, and then nothing changes.
                    ' UseZoomHistory is set before Invalidate, so the repaint already sees it.
                    If .ZoomHistory.MovePrevious Then
                        .Zoom = .ZoomHistory.ZoomLevel
                        .UseZoomHistory = True
                        dsu.Invalidate()
                    End If
                End With

            Case ToolBarButtons.btnZoomForward
                With dsu
                    ' Same as Back but moving forward. Nothing happens once MoveNext reports the
                    ' last entry.
                    If .ZoomHistory.MoveNext Then
                        .Zoom = .ZoomHistory.ZoomLevel
                        .UseZoomHistory = True
                        dsu.Invalidate()
                    End If
                End With
        End Select
    End Sub
#End Region

#Region " Convenience functions "
    ''' <summary>
    ''' Returns whatever image dsu produces. No drawing happens in this control.
    ''' </summary>
    Public Function ExportAsImage() As Image
        Return Me.dsu.ExportAsImage
    End Function
    ''' <summary>
    ''' Reads and writes dsu's MouseFocus directly, like the proxies above.
    ''' </summary>
    Public Property MouseFocus() As Boolean
        Get
            Return Me.dsu.MouseFocus
        End Get
        Set(ByVal Value As Boolean)
            Me.dsu.MouseFocus = Value
        End Set
    End Property
#End Region

End Class
