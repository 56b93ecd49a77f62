' Hosts a scrollable, zoomable drawing page that holds a GraphicObjects collection, paints the
' page with an optional grid, and lets the user select, drag, rotate and zoom objects with the
' mouse. Mouse coordinates arrive in control pixels and are turned into object space by removing
' the scroll offset and dividing by m_zoom; painting goes the other way. MouseDown records the hit
' object in m_objGO and the gesture start, MouseMove moves objects or grows a rubber band, and
' MouseUp commits a click, a band selection, a move or a zoom. The zoom routines leave scroll
' instructions in m_useAutoScroll, m_nonAutoScrollPoint and m_useZoomHistory, which DrawGrid reads
' on the next paint. The selection is held both in each object's Selected flag and in
' m_selectedObjects, and the selection paths clear and set both together.
Imports TallaTra.Drawing.Drawing2D
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports TallaTra.ComponentModel

<ToolboxItem(True)> _
Partial Public Class DesignSurface
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Win32 mouse-move message number, watched in WndProc so the control can take focus when the
    ''' mouse passes over it.
    ''' </summary>
    Private Const WM_MOUSEMOVE As Int32 = &H200
#Region "member variables"
    ''' <summary>
    ''' Raised when a left click on an empty area lands on an object that allows highlighting; that
    ''' object becomes the only highlighted one.
    ''' </summary>
    Shadows Event HighlightChanged(ByVal sender As Object, ByVal e As HighlightChangedEventArgs)
    Event ModeChanged(ByVal sender As Object, ByVal e As ModeChangedEventArgs)

    Event SelectionChanging(ByVal sender As Object, ByVal e As SelectionChangingEventArgs)
    Event Zooming(ByVal sender As Object, ByVal e As ZoomingEventArgs)
    ''' <summary>
    ''' Relays the PositionChanged event of m_zoomHistory to users of this control.
    ''' </summary>
    Event ZoomHistoryPositionChanged As PositionChangedEvent

    ''' <summary>
    ''' Raised on left mouse up after a drag has moved at least one step, carrying the selected
    ''' objects.
    ''' </summary>
    Event MoveComplete(ByVal sender As Object, ByRef e As MoveCompleteEventArgs)
    Event ObjectsMoved(ByVal sender As Object, ByRef e As ObjectsMovedEventArgs)
    Event SelectionsChanged(ByVal sender As Object, ByVal e As SelectionsChangedEventArgs)
    ''' <summary>
    ''' Raised before each object moves. Only for the dragged or anchor object is the handler's
    ''' DragPoint read back and applied; the other selected objects move by the anchor's actual
    ''' shift whatever the handler sets.
    ''' </summary>
    Event ObjectMoving(ByVal sender As Object, ByRef e As ObjectMovingEventArgs)
    Event StatusUpdate(ByVal sender As Object, ByVal e As StatusUpdateEventArgs)
    ''' <summary>
    ''' In Zoom mode a left drag draws a band that the view is zoomed to on release, after which the
    ''' mode switches back to Select.
    ''' </summary>
    Enum SelectionMode
        Zoom
        [Select]
    End Enum
    Private m_borderStyle As BorderStyle
    ''' <summary>
    ''' Declared WithEvents so its PositionChanged can be forwarded as ZoomHistoryPositionChanged.
    ''' </summary>
    Private WithEvents m_zoomHistory As ZoomHistory

    ''' <summary>
    ''' Object-space offset from the cursor to the pressed object's X/Y, so a drag keeps the grab
    ''' point under the cursor. Example: object at (100,50), press at (110,60) gives (-10,-10);
    ''' cursor at (130,70) then puts the object at (120,60).
    ''' </summary>
    Private dragOffset As Point
    ''' <summary>
    ''' Set while a left drag on empty space grows the selection band; MouseUp reads it to tell a
    ''' band from a click.
    ''' </summary>
    Private selectionDragging As Boolean
    ''' <summary>
    ''' Set once a drag has actually moved an object; MouseUp then raises MoveComplete instead of
    ''' handling a click.
    ''' </summary>
    Private dragging As Boolean
    ''' <summary>
    ''' Set while a right drag rotates an object. MouseDown resets all three gesture flags.
    ''' </summary>
    Private rotating As Boolean
    ''' <summary>
    ''' Angle in degrees from the object's position to the cursor at right mouse down, the zero from
    ''' which the rotation is measured.
    ''' </summary>
    Private startingRotation As Single
    ''' <summary>
    ''' The object's rotation at right mouse down, to which the cursor's angular change is added.
    ''' </summary>
    Private originalRotation As Single
    ''' <summary>
    ''' Rubber band in control pixels, not adjusted for scrolling. MouseMove keeps width and height
    ''' non-negative by moving X/Y to the smaller corner.
    ''' </summary>
    Private selectionRect As Rectangle

    ''' <summary>
    ''' Page rectangle in unzoomed object units; the scroll size and the painted page are this
    ''' rectangle scaled by m_zoom.
    ''' </summary>
    Private m_surfaceBounds As Rectangle
    Private m_ShowGrid As Boolean
    Private m_NonPrintingAreaColor As Color
    Private m_GridColor As Color
    Private m_GridSize As Single
    Private m_GridLineWidth As Integer
    Private m_SelectedObject As GraphicObject
    Private m_selectedObjects As GraphicObjects
    ''' <summary>
    ''' Object found under the cursor at the last mouse down, or the anchor picked by MoveObjects;
    ''' Nothing when the press hit empty space.
    ''' </summary>
    Private m_objGO As GraphicObject
    ''' <summary>
    ''' Set by ProcessCmdKey when the key data carries the Control bit, and cleared by any key
    ''' release.
    ''' </summary>
    Private bControlOn As Boolean
    ''' <summary>
    ''' Scale from object units to pixels, 1 at start. The Zoom property keeps it at least 0.001,
    ''' but ZoomIt assigns it directly.
    ''' </summary>
    Private m_zoom As Single
    ''' <summary>
    ''' Control-pixel point of the mouse press, the fixed corner of the rubber band.
    ''' </summary>
    Private m_originalPoint As Point

    Private m_leftMargin As Integer
    Private m_rightMargin As Integer
    Private m_topMargin As Integer
    Private m_bottomMargin As Integer
    Private _surfaceVisible As Boolean
    Private m_drawingObjects As GraphicObjects
    Private m_MouseFocus As Boolean

    ''' <summary>
    ''' True means DrawGrid keeps the current AutoScrollPosition. False means the next paint scrolls
    ''' to m_nonAutoScrollPoint scaled by zoom; OnPaint sets it back to True after each visible
    ''' paint, so the override lasts one paint.
    ''' </summary>
    Private m_useAutoScroll As Boolean
    ''' <summary>
    ''' Object-space point that DrawGrid scrolls to when m_useAutoScroll is False.
    ''' </summary>
    Private m_nonAutoScrollPoint As Point
    Private m_Mode As SelectionMode
    ''' <summary>
    ''' One-shot request for the next DrawGrid to restore the scroll position stored in
    ''' m_zoomHistory; DrawGrid clears it once used.
    ''' </summary>
    Private m_useZoomHistory As Boolean
#End Region

    ''' <summary>
    ''' The drawing collection is given this control, the selection collection is not; the zoom
    ''' starts at 1, so object units first equal pixels.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        m_drawingObjects = New GraphicObjects(Me)
        m_selectedObjects = New GraphicObjects
        m_zoomHistory = New ZoomHistory
        m_zoom = 1
    End Sub

#Region " Properties "

    Public Property Mode() As SelectionMode
        Get
            Return Me.m_Mode
        End Get
        Set(ByVal Value As SelectionMode)
            Me.m_Mode = Value
        End Set
    End Property
    ''' <summary>
    ''' Lets code in the same assembly ask the next paint to restore the zoom history's scroll
    ''' position instead of the current one.
    ''' </summary>
    Friend WriteOnly Property UseZoomHistory() As Boolean
        Set(ByVal Value As Boolean)
            Me.m_useZoomHistory = Value
        End Set
    End Property
    Public ReadOnly Property ZoomHistory() As ZoomHistory
        Get
            Return Me.m_zoomHistory
        End Get
    End Property
    ''' <summary>
    ''' Turning the surface on sizes the scroll range to the zoomed page plus one pixel. Example:
    ''' 800x600 page at zoom 0.5 gives 401x301. AutoScroll follows the flag, and with the surface
    ''' off OnPaint only clears to NonPrintingAreaColor.
    ''' </summary>
    Public Overridable Property SurfaceVisible() As Boolean
        Get
            Return _surfaceVisible
        End Get
        Set(ByVal Value As Boolean)
            Me._surfaceVisible = Value
            If Me._surfaceVisible Then
                Dim t_surfaceSize As Rectangle = Me.m_surfaceBounds
                t_surfaceSize = Me.ZoomRectangle(t_surfaceSize)
                t_surfaceSize.Height += 1
                t_surfaceSize.Width += 1

                ' The scroll range is only reassigned when it differs from the wanted size.
                If Me.AutoScrollMinSize.Height <> t_surfaceSize.Height _
                Or Me.AutoScrollMinSize.Width <> t_surfaceSize.Width Then
                    Me.AutoScrollMinSize = New Size(t_surfaceSize.Width, t_surfaceSize.Height)
                End If
            End If
            Me.AutoScroll = Me._surfaceVisible
        End Set
    End Property
    ''' <summary>
    ''' Setting the bounds only invalidates; the scroll range is brought in line by DrawGrid during
    ''' that paint.
    ''' </summary>
    Public Overridable Property SurfaceBounds() As Rectangle
        Get
            Return Me.m_surfaceBounds
        End Get
        Set(ByVal Value As Rectangle)
            Me.m_surfaceBounds = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property LeftMargin() As Integer
        Get
            Return Me.m_leftMargin
        End Get
        Set(ByVal Value As Integer)
            Me.m_leftMargin = Value
        End Set
    End Property
    Public Property RightMargin() As Integer
        Get
            Return Me.m_rightMargin
        End Get
        Set(ByVal Value As Integer)
            Me.m_rightMargin = Value
        End Set
    End Property
    Public Property TopMargin() As Integer
        Get
            Return Me.m_topMargin
        End Get
        Set(ByVal Value As Integer)
            Me.m_topMargin = Value
        End Set
    End Property
    Public Property BottomMargin() As Integer
        Get
            Return Me.m_bottomMargin
        End Get
        Set(ByVal Value As Integer)
            Me.m_bottomMargin = Value
        End Set
    End Property
    ''' <summary>
    ''' The direction is decided by comparing with the old zoom before clamping, so an equal value
    ''' counts as ZoomIn. Values at or below 0.001 are stored as 0.001. Example: going from 1 to -2
    ''' reports ZoomOut with 0.001. Zooming is raised on each assignment, but nothing is invalidated
    ''' here.
    ''' </summary>
    Public Property Zoom() As Single
        Get
            Return m_zoom
        End Get
        Set(ByVal Value As Single)
            Dim zoomDirection As ZoomType = ZoomType.ZoomIn
            If Value < Me.m_zoom Then
                zoomDirection = ZoomType.ZoomOut
            End If
            If Value > 0.001 Then
                Me.m_zoom = Value
            Else
                Me.m_zoom = 0.001F
            End If
            RaiseEvent Zooming(Me, New ZoomingEventArgs(zoomDirection, Me.m_zoom))
        End Set
    End Property
    ''' <summary>
    ''' True when the zoomed page is strictly smaller than the control in both dimensions. Example:
    ''' 800x600 at zoom 0.5 gives 400x300, which fits a 500x400 control. DrawGrid then pins the
    ''' origin at (0,0).
    ''' </summary>
    Friend Function FitToPage() As Boolean
        Dim ft_surfaceSize As Rectangle = Me.m_surfaceBounds
        ft_surfaceSize = Me.ZoomRectangle(ft_surfaceSize)

        If ft_surfaceSize.Height < Me.Height And ft_surfaceSize.Width < Me.Width Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overridable ReadOnly Property DrawingObjects() As GraphicObjects
        Get
            Return Me.m_drawingObjects
        End Get
    End Property
    Public Overridable Property ShowGrid() As Boolean
        Get
            Return m_ShowGrid
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowGrid = Value
        End Set
    End Property
    Public Overridable Property GridColor() As Color
        Get
            Return m_GridColor
        End Get
        Set(ByVal Value As Color)
            Me.m_GridColor = Value
        End Set
    End Property
    Public Overridable Property NonPrintingAreaColor() As Color
        Get
            Return m_NonPrintingAreaColor
        End Get
        Set(ByVal Value As Color)
            Me.m_NonPrintingAreaColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero or negative widths are rejected with ArgumentOutOfRangeException and the old width is
    ''' kept.
    ''' </summary>
    Public Overridable Property GridLineWidth() As Integer
        Get
            Return Me.m_GridLineWidth
        End Get
        Set(ByVal Value As Integer)
            If (Value > 0) Then
                Me.m_GridLineWidth = Value
            Else
                Throw New ArgumentOutOfRangeException("GridLineWidth", _
                                                      "GridLineWidth must be greater than zero")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Spacing of grid lines in object units; DrawGrid draws no lines when spacing times zoom is
    ''' not positive.
    ''' </summary>
    Public Overridable Property GridSize() As Single
        Get
            Return Me.m_GridSize
        End Get
        Set(ByVal Value As Single)
            Me.m_GridSize = Value
        End Set
    End Property
#End Region
#Region "Methods used on drawing region"

    ''' <summary>
    ''' Scales every component by m_zoom, and CInt rounds to the nearest integer. Example: zoom 0.5
    ''' turns (0,0,800,600) into (0,0,400,300).
    ''' </summary>
    Protected Function ZoomRectangle(ByVal originalRect As Rectangle) As Rectangle
        Return New Rectangle(CInt(originalRect.X * Me.m_zoom), _
                                    CInt(originalRect.Y * Me.m_zoom), _
                                    CInt(originalRect.Width * Me.m_zoom), _
                                    CInt(originalRect.Height * Me.m_zoom))
    End Function
    Protected Function ZoomRectangle(ByVal originalRect As RectangleF) As Rectangle
        Return New Rectangle(CInt(originalRect.X * Me.m_zoom), _
                                    CInt(originalRect.Y * Me.m_zoom), _
                                    CInt(originalRect.Width * Me.m_zoom), _
                                    CInt(originalRect.Height * Me.m_zoom))
    End Function

    ''' <summary>
    ''' Divides every component by m_zoom to return from pixels to object units. Scroll offset is
    ''' not removed here; callers subtract it first where needed. Example: zoom 2 turns
    ''' (100,40,60,20) into (50,20,30,10).
    ''' </summary>
    Protected Function DeZoomRectangle(ByVal originalRect As Rectangle) As Rectangle
        Return New Rectangle(CInt(originalRect.X / Me.m_zoom), _
                                    CInt(originalRect.Y / Me.m_zoom), _
                                    CInt(originalRect.Width / Me.m_zoom), _
                                    CInt(originalRect.Height / Me.m_zoom))
    End Function

    Protected Function DeZoomRectangle(ByVal originalRect As RectangleF) As Rectangle
        Return New Rectangle(CInt(originalRect.X / Me.m_zoom), _
                                    CInt(originalRect.Y / Me.m_zoom), _
                                    CInt(originalRect.Width / Me.m_zoom), _
                                    CInt(originalRect.Height / Me.m_zoom))
    End Function

    ''' <summary>
    ''' Besides painting the page and grid, this keeps the scroll range in line with the zoomed page
    ''' and picks the scroll origin. The Graphics is left translated by that origin, which
    ''' DrawObjects in OnPaint relies on.
    ''' </summary>
    Protected Overridable Sub DrawGrid(ByVal g As Graphics)
        Dim t_surfaceSize As Rectangle = Me.m_surfaceBounds
        t_surfaceSize = Me.ZoomRectangle(t_surfaceSize)
        t_surfaceSize.Height += 1
        t_surfaceSize.Width += 1

        If Me.AutoScrollMinSize.Height <> t_surfaceSize.Height _
        Or Me.AutoScrollMinSize.Width <> t_surfaceSize.Width Then
            Me.AutoScrollMinSize = New Size(t_surfaceSize.Width, t_surfaceSize.Height)
        End If

        Dim ptStart As Point

        ' Order of precedence: a pending zoom-history restore, then the current scroll position,
        ' then an explicit target, or the origin when the page fits.
        If (Me.m_useZoomHistory) Then
            ptStart = New Point(Me.m_zoomHistory.ScrollPosition.X, Me.m_zoomHistory.ScrollPosition.Y)
            Me.AutoScrollPosition = ptStart
            ' The history request is used once; later paints keep whatever scroll the user sets.
            Me.m_useZoomHistory = False
            Me.m_useAutoScroll = True
        ElseIf (Me.m_useAutoScroll) Then
            ptStart = Me.AutoScrollPosition
        Else
            If (Me.FitToPage) Then
                ptStart = New Point(0, 0)
            Else
                ' m_nonAutoScrollPoint is in object units, so it is scaled to pixels. Example:
                ' (200,100) at zoom 2 gives (400,200).
                ptStart = New Point((CInt(Me.m_nonAutoScrollPoint.X * Me.m_zoom)), CInt(Me.m_nonAutoScrollPoint.Y * Me.m_zoom))
                Me.AutoScrollPosition = ptStart
            End If
        End If

        g.TranslateTransform(ptStart.X, ptStart.Y)

        ' The whole area is cleared to the non-printing colour first and the page is then filled
        ' with BackColor, so only the space beyond the page shows NonPrintingAreaColor.
        g.Clear(Me.m_NonPrintingAreaColor)

        g.FillRectangle(New SolidBrush(Me.BackColor), t_surfaceSize)

        If Me.m_ShowGrid Then
            Dim newpen As New Pen(Me.m_GridColor, Me.m_GridLineWidth)
            Dim i As Single
            ' Grid spacing in pixels. Example: GridSize 20 at zoom 0.5 draws lines every 10
            ' pixels, starting one step in, so none is drawn on the page's top or left edge.
            Dim dInc As Single = Me.m_GridSize * Me.m_zoom
            If dInc > 0 Then
                For i = dInc To t_surfaceSize.Height Step dInc
                    g.DrawLine(newpen, 0, i, t_surfaceSize.Width, i)
                Next i
            End If
            Dim dcInc As Single = Me.m_GridSize * Me.m_zoom
            If dcInc > 0 Then
                For i = dcInc To t_surfaceSize.Width Step dcInc
                    g.DrawLine(newpen, i, 0, i, t_surfaceSize.Height)
                Next i
            End If

        End If
    End Sub

    ''' <summary>
    ''' Exceptions from DrawGrid are rethrown wrapped in ApplicationException with the original as
    ''' inner exception; objects are then drawn with the translation DrawGrid left on the Graphics.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics
        g = e.Graphics
        If _surfaceVisible Then
            Try
                DrawGrid(g)
            Catch exp As Exception
                Throw New ApplicationException("Error in DrawGrid (probably zoom related)", exp)
            End Try
            Me.DrawingObjects.DrawObjects(g, Me.m_zoom)
            ' The selection band is in control pixels, so the scroll translation is removed before
            ' it is drawn.
            g.ResetTransform()
            If selectionDragging Then
                DrawSelectionRectangle(g, selectionRect)
            End If
            ' Any explicit scroll target has now been applied, so later paints keep the user's
            ' scroll position.
            Me.m_useAutoScroll = True

        Else
            g.Clear(Me.m_NonPrintingAreaColor)
        End If
    End Sub

    ''' <summary>
    ''' Returns a new bitmap the size of the zoomed page plus one pixel, with the objects drawn at
    ''' the current zoom. Grid, page background and scroll offset are not applied, so uncovered
    ''' pixels keep the bitmap's initial contents. The caller receives the image.
    ''' </summary>
    Friend Function ExportAsImage() As Image
        Dim ei_surfaceSize As Rectangle = Me.m_surfaceBounds
        ei_surfaceSize = Me.ZoomRectangle(ei_surfaceSize)
        ei_surfaceSize.Height += 1
        ei_surfaceSize.Width += 1
        Dim bmp As New System.Drawing.Bitmap(ei_surfaceSize.Width, ei_surfaceSize.Height)
        Dim canvas As Graphics = Graphics.FromImage(bmp)
        Me.DrawingObjects.DrawObjects(canvas, Me.m_zoom)
        Return bmp
    End Function
    Private Sub DrawSelectionRectangle(ByRef g As System.Drawing.Graphics, _
        ByVal selectionRect As System.Drawing.Rectangle)
        Dim ds_solidBrush As SolidBrush
        Dim ds_drawRect As Rectangle
        ' Alpha 75 out of 255 keeps objects under the band visible.
        ds_solidBrush = New SolidBrush(Color.FromArgb(75, Color.Gray))
        ds_drawRect.Size = selectionRect.Size
        'Draw the Selection Rectangle
        If selectionRect.Width < 0 Then
            ' selectionRect.Width is negative so show new X location
            ds_drawRect.X = selectionRect.X - ds_drawRect.Width
        Else
            ' show old X location
            ds_drawRect.X = selectionRect.X
        End If
        ' Same adjustment as for X, applied to the vertical axis.
        If selectionRect.Height < 0 Then
            ' selectionRect.Height is negative so show new Y location
            ds_drawRect.Y = selectionRect.Y - ds_drawRect.Height
        Else
            ' selectionRect.Height is positive so show old Y location
            ds_drawRect.Y = selectionRect.Y
        End If
        ' The band is painted without an outline.
        g.FillRectangle(ds_solidBrush, ds_drawRect)
    End Sub
#End Region
#Region " EventHandlers "

#Region "Conversion from Drawing space to GO Space and vice versa"
    ''' <summary>
    ''' Control pixels to object units: AutoScrollPosition is zero or negative, so subtracting it
    ''' adds the scrolled distance before dividing by zoom. Example: click (50,30), scrolled by
    ''' (100,40), zoom 2 gives (75,35).
    ''' </summary>
    Private Function gscTogoc(ByVal gsPT As Point) As Point
        Dim pt As New Point
        pt.X = CInt((gsPT.X - Me.AutoScrollPosition.X) / m_zoom)
        pt.Y = CInt((gsPT.Y - Me.AutoScrollPosition.Y) / m_zoom)
        Return pt
    End Function

    ''' <summary>
    ''' Same conversion as the Point overload, taking separate coordinates.
    ''' </summary>
    Private Function gscTogoc(ByVal X As Integer, ByVal Y As Integer) As Point
        Dim pt As New Point
        pt.X = CInt((X - Me.AutoScrollPosition.X) / m_zoom)
        pt.Y = CInt((Y - Me.AutoScrollPosition.Y) / m_zoom)
        Return pt
    End Function
    ''' <summary>
    ''' Object units to pixels by scaling only; no scroll offset is added, so the result is relative
    ''' to the page origin.
    ''' </summary>
    Private Function gocTogsc(ByVal goPT As Point) As Point
        Dim pt As New Point
        pt.X = CInt(goPT.X * m_zoom)
        pt.Y = CInt(goPT.Y * m_zoom)
        Return pt
    End Function

    ''' <summary>
    ''' Same scaling as the Point overload, taking separate coordinates.
    ''' </summary>
    Private Function gocTogsc(ByVal X As Integer, ByVal Y As Integer) As Point
        Dim pt As New Point
        pt.X = CInt(X * m_zoom)
        pt.Y = CInt(Y * m_zoom)
        Return pt
    End Function
#End Region

    ''' <summary>
    ''' Starts a gesture: clears the three gesture flags and finds the object under the cursor in
    ''' object space. Ctrl-click toggling is left to MouseUp; here a plain click on an unselected
    ''' object replaces the selection, while one on an already selected object keeps the group so it
    ''' can be dragged.
    ''' </summary>
    Private Sub GraphicsSurface_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Me.dragging = False
        Me.selectionDragging = False
        Me.rotating = False
        Dim goPoint As System.Drawing.Point
        goPoint = gscTogoc(e.X, e.Y)
        m_objGO = Me.m_drawingObjects.FindObjectAtPoint(Me.m_zoom, goPoint, False)

        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _
          Me.m_Mode = SelectionMode.Select Then

            ' Check to see if the mouse clicked on an item
            If Not m_objGO Is Nothing Then ' Mouse clicked on a graphic object


                ' Control not pressed
                If Not Me.bControlOn AndAlso Not Me.m_objGO.Selected Then
                    ' Raise SelectionChanging Event.
                    RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(Me.m_objGO))
                    ' Selected flags are cleared before the list is emptied so no object stays
                    ' flagged while out of the list.
                    Dim g2 As GraphicObject
                    For Each g2 In Me.m_selectedObjects
                        g2.Selected = False
                    Next
                    Me.m_objGO.Selected = True
                    Me.m_selectedObjects.Clear()
                    Me.m_selectedObjects.Add(Me.m_objGO)
                    RaiseEvent SelectionsChanged(Me, _
       New SelectionsChangedEventArgs _
           (Me.m_selectedObjects))
                    If m_objGO Is Nothing Then RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "No Object Selected", Nothing, 0)) Else RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "Selected Object Changed", m_objGO.Position, 0))
                    ' The grab offset is only recorded for movable objects; otherwise it keeps its
                    ' previous value.
                    If Me.m_objGO.AllowMove Then
                        Me.dragOffset.X = Me.m_objGO.X - goPoint.X
                        Me.dragOffset.Y = Me.m_objGO.Y - goPoint.Y
                    End If
                    Me.Invalidate()
                ElseIf Not Me.bControlOn AndAlso Me.m_objGO.Selected Then
                    If Me.m_objGO.AllowMove Then
                        Me.dragOffset.X = Me.m_objGO.X - goPoint.X
                        Me.dragOffset.Y = Me.m_objGO.Y - goPoint.Y
                    End If

                End If
            ElseIf m_objGO Is Nothing Then ' Mouse clicked on a blank area

                ' Get the Highlighted Object if any at the point clicked.
                m_objGO = Me.m_drawingObjects.FindObjectAtPoint(Me.m_zoom, goPoint, True)
                ' The second hit test looks for highlightable objects. Any object found is then
                ' dropped from m_objGO, so the press still counts as empty space and starts a
                ' band.
                If Not m_objGO Is Nothing Then
                    If m_objGO.AllowHighlight Then
                        Dim g As GraphicObject
                        ' Clearing all highlights first keeps at most one object highlighted.
                        For Each g In Me.m_drawingObjects
                            g.Highlighted = False
                        Next
                        m_objGO.Highlighted = True
                        RaiseEvent HighlightChanged(Me, New _
                            HighlightChangedEventArgs _
                            (Me.m_objGO))
                    End If
                    ' A GO that is highlighted cannot be selectable.
                    m_objGO = Nothing
                End If

                'Now start selecting all objects in the selection rectangle.
                selectionRect.X = e.X
                selectionRect.Y = e.Y
                selectionRect.Height = 0
                selectionRect.Width = 0
                ' The press point is kept in object units as a possible scroll target and in
                ' control pixels as the band's fixed corner.
                Me.m_nonAutoScrollPoint = New Point(goPoint.X, goPoint.Y)
                Me.m_originalPoint = New Point(e.X, e.Y)
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right AndAlso _
            Me.m_Mode = SelectionMode.Select Then
            'On Mouse down, user right clicked (or clockwise rotate)
            If Not m_objGO Is Nothing Then
                ' A right press only records the starting angle and rotation; MouseMove applies
                ' the turn.
                If m_objGO.AllowRotation Then
                    startingRotation = AngleToPoint(m_objGO.Position, goPoint)
                    originalRotation = m_objGO.Rotation
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left AndAlso _
            Me.m_Mode = SelectionMode.Zoom Then

            'Mode.zoom
            selectionRect.X = e.X
            selectionRect.Y = e.Y
            selectionRect.Height = 0
            selectionRect.Width = 0
            ' In Zoom mode the band starts the same way whether or not an object is under the
            ' cursor.
            Me.m_nonAutoScrollPoint = New Point(goPoint.X, goPoint.Y)
            Me.m_originalPoint = New Point(e.X, e.Y)
        End If
    End Sub
    ''' <summary>
    ''' With no clicked object, or one no longer selected, the first selected object becomes the
    ''' anchor, so the selection must not be empty then.
    ''' </summary>
    Public Sub MoveObjects(ByVal xShift As Integer, ByVal yShift As Integer)
        ' Anchor: the pressed object if it is still selected, otherwise the first selected object.
        If m_objGO Is Nothing OrElse Not Me.m_selectedObjects.Contains(m_objGO) Then
            m_objGO = Me.m_selectedObjects(0)
        End If
        ' The requested position is the anchor's position plus the shift; an ObjectMoving handler
        ' may replace it through DragPoint.
        Dim xLastShift As Integer = Me.m_objGO.Position.X + xShift
        Dim yLastShift As Integer = Me.m_objGO.Position.Y + yShift
        Dim pt As New Point(xLastShift, yLastShift)
        Dim oldLocation As Point = Me.m_objGO.Position
        Dim oma As New ObjectMovingEventArgs(Me.m_objGO, pt)

        ' If the anchor cannot move, the measured shift below is zero and no other object moves
        ' either.
        If m_objGO.AllowMove Then
            'Raise the ObjectMoving event for main object.
            RaiseEvent ObjectMoving(Me, oma)
            Me.m_objGO.Position = oma.DragPoint
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectMoved, m_objGO, String.Format("Object Moved to {0},{1}", Me.m_objGO.Position.X, Me.m_objGO.Position.Y), Me.m_objGO.Position, 0))
        End If

        ' The shift is measured after the handler ran, so the other objects follow the anchor's
        ' actual move. Example: request (5,0), handler snaps to (10,0), the others move 10.
        Dim xMove As Integer = Me.m_objGO.Position.X - oldLocation.X
        Dim yMove As Integer = Me.m_objGO.Position.Y - oldLocation.Y
        Dim g As GraphicObject

        'Now all other selected objects need to move the same as the
        'clicked on object.
        For Each g In Me.m_selectedObjects
            ' The anchor was already moved and objects that disallow moving stay where they are.
            If g IsNot Me.m_objGO AndAlso g.AllowMove Then
                oma = New ObjectMovingEventArgs(g, g.Position)
                'Raise the ObjectMoving event.
                RaiseEvent ObjectMoving(Me, oma)

                g.Position = New System.Drawing.Point(g.Position.X + xMove, g.Position.Y + yMove)

                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectMoved, g, String.Format("Object Moved to {0},{1}", g.Position.X, g.Position.Y), g.Position, 0))
            End If
        Next
        ' ObjectsMoved is raised once for the whole selection, even when nothing moved.
        Dim omsa As New ObjectsMovedEventArgs(Me.m_selectedObjects)

        'Raise the ObjectsMoved event.
        RaiseEvent ObjectsMoved(Me, omsa)

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Every move reports the cursor in object units through StatusUpdate, whatever the mode or
    ''' buttons.
    ''' </summary>
    Private Sub GraphicsSurface_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim goPoint As System.Drawing.Point
        goPoint = gscTogoc(e.X, e.Y)
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.MouseMoved, m_objGO, String.Format("Mouse Moved to {0},{1}", goPoint.X, goPoint.Y), goPoint, 0))
        If Me.m_Mode = SelectionMode.Select And e.Button = Windows.Forms.MouseButtons.Left Then
            ' Left drag from empty space without Ctrl grows the band. The selection is rebuilt
            ' from scratch on each move, so shrinking the band drops objects again.
            If m_objGO Is Nothing And Not Me.bControlOn Then

                ' mouse left down
                If selectionDragging = False Then selectionDragging = True

                'De Select All selected objects
                Dim g As GraphicObject
                For Each g In Me.m_selectedObjects
                    g.Selected = False
                Next
                Me.m_selectedObjects.Clear()

                'Calculate the selection rectangle
                Dim t_rect As Rectangle = Me.DeZoomRectangle(New Rectangle(Me.selectionRect.X - Me.AutoScrollPosition.X, _
                                       Me.selectionRect.Y - Me.AutoScrollPosition.Y, _
                                       Me.selectionRect.Width, _
                                       Me.selectionRect.Height))

                'Find all objects which intersect with this selection rectangle.
                Dim g2 As GraphicObject
                For Each g2 In Me.m_drawingObjects
                    ' Only objects that allow selection and hit the band are added;
                    ' SelectionChanging and StatusUpdate fire for each of them on every move.
                    If g2.AllowSelection AndAlso g2.HitTest(t_rect) Then
                        g2.Selected = True
                        Me.m_selectedObjects.Add(g2)
                        RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(g2))
                        If g2 Is Nothing Then RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, g2, "No Object Selected", Nothing, 0)) Else RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, g2, "Selected Object Changed", g2.Position, 0))
                    End If
                Next

                'Calculate the selection rectangle for Zoom coordinates
                If e.X < Me.m_originalPoint.X Then
                    selectionRect.X = e.X
                    selectionRect.Width = Me.m_originalPoint.X - e.X
                End If
                If e.Y < Me.m_originalPoint.Y Then
                    selectionRect.Y = e.Y
                    selectionRect.Height = Me.m_originalPoint.Y - e.Y
                End If
                If e.X > Me.m_originalPoint.X Then
                    selectionRect.X = Me.m_originalPoint.X
                    selectionRect.Width = e.X - Me.m_originalPoint.X
                End If
                If e.Y > Me.m_originalPoint.Y Then
                    selectionRect.Y = Me.m_originalPoint.Y
                    selectionRect.Height = e.Y - Me.m_originalPoint.Y
                End If

                Me.Invalidate()


            ElseIf (Me.m_objGO Is Nothing And Me.bControlOn) Then
                'mouse down - do nothing
            ElseIf Not Me.m_objGO Is Nothing And Not Me.bControlOn Then
                ' Adding the grab offset turns the cursor into the object's new top-left position.
                goPoint.Offset(Me.dragOffset.X, Me.dragOffset.Y)

                ' Unchanged position: returns before any event fires or the dragging flag is set.
                If m_objGO.Position.X = goPoint.X AndAlso _
                   m_objGO.Position.Y = goPoint.Y Then
                    Exit Sub
                End If

                ' Marks a real move so MouseUp raises MoveComplete instead of treating the release
                ' as a click.
                dragging = True

                Dim oldLocation As Point = Me.m_objGO.Position
                Dim oma As New ObjectMovingEventArgs(m_objGO, goPoint)
                If Me.m_objGO.AllowMove Then
                    'Raise the ObjectMoving event for the main object
                    RaiseEvent ObjectMoving(Me, oma)
                    Me.m_objGO.Position = oma.DragPoint
                    RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectMoved, Me.m_objGO, String.Format("Object Moved to {0},{1}", Me.m_objGO.Position.X, Me.m_objGO.Position.Y), Me.m_objGO.Position, 0))
                End If
                ' As in MoveObjects, the other selected objects follow the pressed object's actual
                ' shift after the handler ran.
                Dim xMove As Integer = Me.m_objGO.Position.X - oldLocation.X
                Dim yMove As Integer = Me.m_objGO.Position.Y - oldLocation.Y
                Dim g As GraphicObject


                'Now all other selected objects need to move the same as the
                'clicked on object.
                For Each g In Me.m_selectedObjects
                    If g IsNot Me.m_objGO AndAlso g.AllowMove Then
                        oma = New ObjectMovingEventArgs(g, g.Position)
                        'Raise the ObjectMoving event.
                        RaiseEvent ObjectMoving(Me, oma)
                        g.Position = New Point(g.Position.X + xMove, g.Position.Y + yMove)
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectMoved, g, String.Format("Object Moved to {0},{1}", g.Position.X, g.Position.Y), g.Position, 0))
                    End If
                Next
                Dim omsa As New ObjectsMovedEventArgs(Me.m_selectedObjects)
                'Raise the ObjectsMoved event.
                RaiseEvent ObjectsMoved(Me, omsa)

                Me.Invalidate()
            End If
        ElseIf Me.m_Mode = SelectionMode.Select And e.Button = Windows.Forms.MouseButtons.Right Then
            ' mouse right down - (but in this mode also includes clockwise rotate)
            If Not Me.m_objGO Is Nothing Then
                If m_objGO.AllowRotation Then
                    rotating = True
                    ' New rotation = current cursor angle minus starting angle plus original
                    ' rotation, rounded and taken Mod 360. Example: original 30, start angle 0,
                    ' cursor now at 90 gives 120. Mod keeps the dividend's sign, so -45 stays -45.
                    Dim tempRot As Single = AngleToPoint(Me.m_objGO.Position, goPoint)
                    tempRot = CInt((tempRot - startingRotation + originalRotation) Mod 360)
                    Me.m_objGO.Rotation = tempRot
                    RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectRotated, Me.m_objGO, String.Format("Object Rotated to {0} degrees", tempRot), Nothing, tempRot))
                End If
            End If
        ElseIf Me.m_Mode = SelectionMode.Zoom And e.Button = Windows.Forms.MouseButtons.Left Then
            ' Zoom mode draws the band the same way but selects nothing.
            If selectionDragging = False Then selectionDragging = True
            'Calculate the selection rectangle for Zoom coordinates
            If e.X < Me.m_originalPoint.X Then
                selectionRect.X = e.X
                selectionRect.Width = Me.m_originalPoint.X - e.X
            End If
            If e.Y < Me.m_originalPoint.Y Then
                selectionRect.Y = e.Y
                selectionRect.Height = Me.m_originalPoint.Y - e.Y
            End If
            If e.X > Me.m_originalPoint.X Then
                selectionRect.X = Me.m_originalPoint.X
                selectionRect.Width = e.X - Me.m_originalPoint.X
            End If
            If e.Y > Me.m_originalPoint.Y Then
                selectionRect.Y = Me.m_originalPoint.Y
                selectionRect.Height = e.Y - Me.m_originalPoint.Y
            End If
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' In Select mode the gesture flags decide what a left release means: a click, the end of a
    ''' band, or the end of a drag.
    ''' </summary>
    Private Sub GraphicsSurface_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso Me.m_Mode = SelectionMode.Select Then
            ' Neither flag set means a click without movement.
            If selectionDragging = False AndAlso dragging = False Then
                ' Ctrl-click toggles the object's membership in the selection and flag together.
                If Not m_objGO Is Nothing AndAlso bControlOn Then
                    m_objGO.Selected = Not m_objGO.Selected
                    If m_objGO.Selected Then
                        Me.m_selectedObjects.Add(m_objGO)
                    Else
                        Me.m_selectedObjects.Remove(m_objGO)
                    End If
                    RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(Me.m_objGO))

                    If m_objGO Is Nothing Then
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "No Object Selected", Nothing, 0))
                    Else
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "Selected Object Changed", m_objGO.Position, 0))
                    End If
                    RaiseEvent SelectionsChanged(Me, _
    New SelectionsChangedEventArgs(Me.m_selectedObjects))
                ElseIf Not m_objGO Is Nothing AndAlso Me.bControlOn = False Then
                    'De Select All selected objects
                    Dim g As GraphicObject
                    For Each g In Me.m_selectedObjects
                        g.Selected = False
                    Next
                    Me.m_selectedObjects.Clear()
                    RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(Me.m_objGO))

                    m_objGO.Selected = True
                    Me.m_selectedObjects.Add(m_objGO)
                    RaiseEvent SelectionsChanged(Me, _
                        New SelectionsChangedEventArgs(Me.m_selectedObjects))
                    If m_objGO Is Nothing Then
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "No Object Selected", Nothing, 0))
                    Else
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "Selected Object Changed", m_objGO.Position, 0))
                    End If

                    Me.Invalidate()

                ElseIf m_objGO Is Nothing AndAlso Me.bControlOn = False Then
                    RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(Nothing))
                    'De Select All selected objects
                    Dim g As GraphicObject
                    For Each g In Me.m_selectedObjects
                        g.Selected = False
                    Next
                    Me.m_selectedObjects.Clear()
                    RaiseEvent SelectionsChanged(Me, _
                        New SelectionsChangedEventArgs(Me.m_selectedObjects))
                    If m_objGO Is Nothing Then
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "No Object Selected", Nothing, 0))
                    Else
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, m_objGO, "Selected Object Changed", m_objGO.Position, 0))
                    End If
                End If
                Me.Invalidate()
            ElseIf selectionDragging AndAlso dragging = False Then
                selectionDragging = False
                RaiseEvent SelectionsChanged(Me, New SelectionsChangedEventArgs(Me.m_selectedObjects))
                Me.Invalidate()
            ElseIf Not selectionDragging AndAlso dragging Then
                Dim mc_moveargs As New MoveCompleteEventArgs(Me.m_selectedObjects)
                RaiseEvent MoveComplete(Me, mc_moveargs)

                Me.Invalidate()
                dragging = False
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right AndAlso _
            Me.m_Mode = SelectionMode.Select Then

            ' The rotation was applied during the moves, so only the flag is reset.
            If rotating Then
                rotating = False
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left AndAlso _
            Me.m_Mode = SelectionMode.Zoom Then

            ' The band in control pixels is divided by zoom and the view fitted to it. The scroll
            ' target set at mouse down is the object-space press point, which the paint scrolls to
            ' while m_useAutoScroll is False.
            If selectionDragging Then
                selectionDragging = False
                Dim t_rect As Rectangle = DeZoomRectangle(selectionRect)
                ZoomIt(t_rect)
                If Not (t_rect.Height < 0) AndAlso Not (t_rect.Width < 0) Then
                    Me.m_useAutoScroll = False
                Else
                    Me.m_useAutoScroll = True
                End If
                ' Painting at once through CreateGraphics applies the new scroll position before
                ' it is stored in the history.
                Me.OnPaint(New System.Windows.Forms.PaintEventArgs(Me.CreateGraphics(), Me.ClientRectangle))
                If Not (t_rect.Height < 0) AndAlso Not (t_rect.Width < 0) Then
                    Me.m_zoomHistory.Add(Me.m_zoom, Me.AutoScrollPosition)
                End If
                'Zoom complete so go back to select mode
                Me.m_Mode = SelectionMode.Select
                ' A zoom band is one-shot: the control goes back to Select mode and reports it.
                RaiseEvent ModeChanged(Me, New ModeChangedEventArgs(Me.m_Mode))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each wheel event changes the zoom by 0.001 whatever the size of Delta, through the Zoom
    ''' property, so the minimum clamp and Zooming apply. Example: zoom 1 becomes 1.001. Each event
    ''' also adds a history entry.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Delta <> 0 Then
            Dim numberOfTextLinesToMove As Integer = Math.Abs(e.Delta \ 120)

            If e.Delta < 0 Then
                Me.Zoom -= 0.001
            Else
                Me.Zoom += 0.001
            End If
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SurfaceZoomChanged, m_SelectedObject, String.Format("Zoom set to {0}", Me.m_zoom), Nothing, Me.m_zoom))

            Me.Invalidate()
            Me.m_zoomHistory.Add(Me.m_zoom, Me.AutoScrollPosition)
        End If
    End Sub
    ''' <summary>
    ''' Replacing the collection leaves m_selectedObjects and the objects' flags as they were.
    ''' </summary>
    Public Property Objects() As GraphicObjects
        Get
            Return Me.m_drawingObjects
        End Get
        Set(ByVal Value As GraphicObjects)
            Me.m_drawingObjects = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter clears the current selection, then flags and adds every object in Value, raising
    ''' SelectionChanging and StatusUpdate for each. Passing Nothing clears without raising
    ''' SelectionsChanged.
    ''' </summary>
    Public Property SelectedObjects() As GraphicObjects
        Get
            Return Me.m_selectedObjects
        End Get
        Set(ByVal Value As GraphicObjects)
            ' unselect all items
            Dim g As GraphicObject
            For Each g In Me.m_selectedObjects
                g.Selected = False
            Next
            Me.m_selectedObjects.Clear()
            If Not Value Is Nothing Then
                Dim gNew As GraphicObject
                For Each gNew In Value
                    gNew.Selected = True
                    Me.m_selectedObjects.Add(gNew)
                    RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(gNew))
                    If gNew Is Nothing Then
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, gNew, "No Object Selected", Nothing, 0))
                    Else
                        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, gNew, "Selected Object Changed", gNew.Position, 0))
                    End If
                Next
                RaiseEvent SelectionsChanged(Me, New SelectionsChangedEventArgs(Me.m_selectedObjects))
            End If
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the first object in the selection list. The setter replaces the whole
    ''' selection with one object; setting Nothing clears it and raises only SelectionChanging and
    ''' StatusUpdate, not SelectionsChanged.
    ''' </summary>
    Public Property SelectedObject() As GraphicObject
        Get
            Return Me.m_selectedObjects(0)
        End Get
        Set(ByVal Value As GraphicObject)
            RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(Value))
            ' unselect all
            Dim g As GraphicObject
            For Each g In Me.m_selectedObjects
                g.Selected = False
            Next
            Me.m_selectedObjects.Clear()
            If Value Is Nothing Then
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, Value, "No Object Selected", Nothing, 0))
            Else
                Value.Selected = True
                Me.m_selectedObjects.Add(Value)
                RaiseEvent SelectionsChanged(Me, New SelectionsChangedEventArgs(Me.m_selectedObjects))
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SelectionChanged, Value, "Selected Object Changed", Value.Position, 0))
            End If
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Removes only the first selected object from the drawing, clears the selection and sets the
    ''' removed object's Container to Nothing. An object not in the drawing collection is left
    ''' alone.
    ''' </summary>
    Public Sub DeleteSelectedObject()
        Dim objectToDelete As GraphicObject = Me.SelectedObject
        If Not objectToDelete Is Nothing Then
            If Me.m_drawingObjects.Contains(objectToDelete) Then
                Me.m_drawingObjects.Remove(objectToDelete)
                Me.SelectedObject = Nothing
                objectToDelete.Container = Nothing
                Me.Invalidate()
            End If
        End If
    End Sub

    Public Sub DeleteAllObjects()
        DeleteAllObjects(True)
    End Sub

    ''' <summary>
    ''' Both collections are emptied without touching the objects' Selected flags; callers that
    ''' batch changes can pass False and repaint later.
    ''' </summary>
    Public Sub DeleteAllObjects(ByVal invalidateDesignSurface As Boolean)
        Me.m_drawingObjects.Clear()
        Me.m_SelectedObject = Nothing
        Me.m_selectedObjects.Clear()
        If (invalidateDesignSurface) Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' keyData equals keyData Or Control only when the Control bit is already set, so Ctrl pressed
    ''' alone or with another key sets the flag. The key is still passed on to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If (keyData = (keyData Or Keys.Control)) Then
            Me.bControlOn = True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function
    ''' <summary>
    ''' Releasing any key clears the Control flag, including another key released while Ctrl is
    ''' still held.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.bControlOn = False
        MyBase.OnKeyUp(e)
    End Sub
    ''' <summary>
    ''' Angle of the vector from Origin to Target in degrees, from -180 to 180. With Y growing
    ''' downward, positive angles turn clockwise on screen. Example: Target (0,10) from (0,0) gives
    ''' 90.
    ''' </summary>
    Private Function AngleToPoint(ByVal Origin As Point, ByVal Target As Point) As Single
        Target.X -= Origin.X
        Target.Y -= Origin.Y
        Return CSng(Math.Atan2(Target.Y, Target.X) / (Math.PI / 180))
    End Function

    ''' <summary>
    ''' Delete removes the first selected object, and only if that object allows deleting.
    ''' </summary>
    Private Sub DesignSurface_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyData
            Case Keys.Delete
                If Not Me.SelectedObject Is Nothing Then
                    If Me.SelectedObject.AllowDelete Then
                        Me.DeleteSelectedObject()
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The border is drawn by the window through style bits, which take effect only when the handle
    ''' is created.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams

            ' change border style
            Select Case Me.m_borderStyle
                Case BorderStyle.Fixed3D
                    ' WS_EX_CLIENTEDGE
                    cp.ExStyle = cp.ExStyle Or &H200
                Case BorderStyle.FixedSingle
                    ' WS_BORDER
                    cp.Style = cp.Style Or &H800000
            End Select

            Return cp
        End Get
    End Property

    ''' <summary>
    ''' A change recreates the window handle so CreateParams applies the new border; assigning the
    ''' current value does nothing.
    ''' </summary>
    <Category("Appearance")> Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return Me.m_borderStyle
        End Get
        Set(ByVal value As System.Windows.Forms.BorderStyle)
            If value <> Me.m_borderStyle Then
                ' update border style
                Me.m_borderStyle = value
                Me.RecreateHandle()
            End If
        End Set
    End Property

#End Region

#Region "Find"
    ''' <summary>
    ''' The point is expected in object units; the current zoom is passed along to the collection's
    ''' hit test.
    ''' </summary>
    Public Function FindObjectAtPoint(ByVal pt As Point) As GraphicObject
        Return Me.m_drawingObjects.FindObjectAtPoint(Me.m_zoom, pt)
    End Function

    Public Function FindAnyObjectWithTag(ByVal tag As Object) As GraphicObject
        Return Me.m_drawingObjects.FindAnyObjectWithTag(tag)
    End Function

    Public Function FindVisibleObjectWithTag(ByVal tag As Object) As GraphicObject
        Return Me.m_drawingObjects.FindVisibleObjectWithTag(tag)
    End Function

    Public Function FindAnyObjectsWithTags(ByVal tags() As Object) As GraphicObjects
        Return Me.m_drawingObjects.FindAnyObjectsWithTags(tags)
    End Function

    Public Function FindVisibleObjectsWithTags(ByVal tags() As Object) As GraphicObjects
        Return Me.m_drawingObjects.FindVisibleObjectsWithTags(tags)
    End Function

#End Region
#Region "Zoom Functions"
    ''' <summary>
    ''' Zoom the selected/group of objects to the window if necessary 
    ''' </summary>
    Public Sub ZoomObject()
        Dim t_X_Left() As Integer
        Dim t_Y_Right() As Integer
        Dim t_X_Right() As Integer
        Dim t_Y_Left() As Integer
        Dim t_objects As Integer
        ' An empty selection shows a message box and leaves the zoom unchanged.
        If Me.m_selectedObjects.Count = 0 Then
            MsgBox("No Object Selected")
            Exit Sub
        Else
            ReDim t_X_Left(Me.m_selectedObjects.Count - 1)
            ReDim t_Y_Right(Me.m_selectedObjects.Count - 1)
            ReDim t_X_Right(Me.m_selectedObjects.Count - 1)
            ReDim t_Y_Left(Me.m_selectedObjects.Count - 1)
        End If
        Dim t_path As GraphicsPath
        Dim t_matrix As Matrix
        Dim g As GraphicObject

        For Each g In Me.m_selectedObjects
            t_matrix = New Matrix
            t_path = g.Path
            ' Rotating about the object's position makes the bounds follow the painted
            ' orientation.
            If Not g.Rotation = 0 Then t_matrix.RotateAt(g.Rotation, New PointF(g.Position.X, g.Position.Y))
            t_path.Transform(t_matrix)
            ' get largest bounds
            t_X_Left(t_objects) = CInt(t_path.GetBounds.X)
            ' Despite the array names, t_Y_Right collects tops and t_Y_Left collects bottoms.
            t_X_Right(t_objects) = CInt(t_path.GetBounds.X + t_path.GetBounds.Width)
            t_Y_Left(t_objects) = CInt(t_path.GetBounds.Y + t_path.GetBounds.Height)
            t_Y_Right(t_objects) = CInt(t_path.GetBounds.Y)
            t_objects += 1
            t_matrix.Dispose()
            t_path.Dispose()
        Next

        ' Reversing after the ascending sort puts the largest right and bottom edges first, so
        ' index 0 of each array is the needed extreme.
        Array.Sort(t_X_Right)
        Array.Reverse(t_X_Right)
        Array.Sort(t_X_Left)
        Array.Sort(t_Y_Right)
        Array.Sort(t_Y_Left)
        Array.Reverse(t_Y_Left)

        'Size rectangle to zoom into by multi selected object bounds
        Dim t_Rect As Rectangle
        ' The group's top-left becomes the scroll target for the next paint.
        Me.m_nonAutoScrollPoint = New Point(t_X_Left(0), t_Y_Right(0))
        t_Rect = New Rectangle( _
          t_X_Left(0), t_Y_Right(0), _
          t_X_Right(0) - t_X_Left(0), _
          t_Y_Left(0) - t_Y_Right(0))
        Me.m_useAutoScroll = False
        ZoomIt(t_Rect)

        ' Painting at once applies the new zoom and scroll before the position is stored in the
        ' history.
        Me.OnPaint(New System.Windows.Forms.PaintEventArgs(Me.CreateGraphics(), Me.ClientRectangle))
        If Not (t_Rect.Height < 0) AndAlso Not (t_Rect.Width < 0) Then
            Me.m_zoomHistory.Add(Me.m_zoom, Me.AutoScrollPosition)
        End If
    End Sub
    ''' <summary>
    ''' Sets a scroll target so rect lands in the centre of the view, clamped at zero. Example:
    ''' 800x600 view at zoom 1, rect (1000,500,200,100): offsets (300,250) give target (700,250).
    ''' </summary>
    Private Sub CentreIt(ByVal rect As Rectangle)

        Dim drawRect As Rectangle = Me.DeZoomRectangle(Me.ClientRectangle)

        Me.m_useAutoScroll = False
        Dim centre As New PointF( _
          (drawRect.Width - rect.Width) / 2, _
          (drawRect.Height - rect.Height) / 2)
        Dim centreX As Integer = CInt(rect.X - centre.X)
        If centreX < 0 Then centreX = 0
        Dim centreY As Integer = CInt(rect.Y - centre.Y)
        If centreY < 0 Then centreY = 0
        Me.m_nonAutoScrollPoint = New Point(centreX, centreY)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Fits the whole page; the history entry records the origin as scroll position.
    ''' </summary>
    Public Sub ZoomAll()
        ZoomIt(Me.m_surfaceBounds)
        Me.m_zoomHistory.Add(Me.m_zoom, New Point(0, 0))
    End Sub
    ''' <summary>
    ''' Zoom is the smaller of the height and width ratios, so bounds fit both ways. Each axis
    ''' reserves room for a scrollbar when the page at that scale would overflow the other axis.
    ''' Example: 801x601 control, 800x600 page and bounds give 1. The zoom is assigned directly,
    ''' bypassing the 0.001 clamp and the Zooming event.
    ''' </summary>
    Private Sub ZoomIt(ByVal bounds As Rectangle)
        Dim zoomY As Double = (Me.Height - 1) / (bounds.Height)
        Dim zoomX As Double
        If (Me.m_surfaceBounds.Width * zoomY) > Me.Width Then
            Dim hScrollHeight As Integer = SystemInformation.HorizontalScrollBarHeight + 1
            zoomY = (Me.Height - hScrollHeight) / (bounds.Height)
        End If
        zoomX = (Me.Width - 1) / (bounds.Width)
        If (Me.m_surfaceBounds.Height * zoomX) > Me.Height Then
            Dim vScrollWidth As Integer = SystemInformation.VerticalScrollBarWidth + 1
            zoomX = (Me.Width - vScrollWidth) / (bounds.Width)
        End If

        Me.m_zoom = CSng(Math.Min(zoomY, zoomX))
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Same strict fit test as the parameterless overload, applied to the given rectangle in object
    ''' units.
    ''' </summary>
    Friend Function FitToPage(ByVal bounds As Rectangle) As Boolean
        bounds = Me.ZoomRectangle(bounds)

        If bounds.Height < Me.Height And bounds.Width < Me.Width Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Scrolls the rectangle's top-left to the corner and fits it; the history entry records the
    ''' origin, not the resulting scroll position.
    ''' </summary>
    Public Sub ZoomToRectangle(ByVal rect As Rectangle)
        Me.m_nonAutoScrollPoint = rect.Location
        Me.m_useAutoScroll = False
        Me.ZoomIt(rect)
        Me.m_zoomHistory.Add(Me.m_zoom, New Point(0, 0))
    End Sub
    ''' <summary>
    ''' Builds a rectangle of page height with the control's aspect ratio so the fit is set by the
    ''' page height. Example: 1000x500 control and 600-high page give 1200x600.
    ''' </summary>
    Public Sub ZoomHeight()
        Dim Ratio As Double = Me.Width / Me.Height
        Dim newWidth As Integer = CInt(Me.m_surfaceBounds.Height * Ratio)
        Me.ZoomIt(New Rectangle(0, 0, newWidth, Me.m_surfaceBounds.Height))
        Me.m_zoomHistory.Add(Me.m_zoom, New Point(0, 0))
    End Sub
    ''' <summary>
    ''' Mirror of ZoomHeight: the rectangle takes the page width and the control's aspect ratio, so
    ''' the width sets the zoom.
    ''' </summary>
    Public Sub ZoomWidth()
        Dim Ratio As Double = Me.Height / Me.Width
        Dim newHeight As Integer = CInt(Me.m_surfaceBounds.Width * Ratio)
        Me.ZoomIt(New Rectangle(0, 0, Me.m_surfaceBounds.Width, newHeight))
        Me.m_zoomHistory.Add(Me.m_zoom, New Point(0, 0))
    End Sub
#End Region
#Region "Repaint"
    ''' <summary>
    ''' Paints at once through a new Graphics instead of waiting for an Invalidate to be processed.
    ''' </summary>
    Friend Sub ForceRePaint()
        Me.OnPaint(New System.Windows.Forms.PaintEventArgs(Me.CreateGraphics(), Me.ClientRectangle))
    End Sub

#End Region

    Private Sub m_zoomHistory_PositionChanged(ByVal sender As Object, ByVal e As TallaTra.ComponentModel.PositionChangedEventArgs) Handles m_zoomHistory.PositionChanged
        RaiseEvent ZoomHistoryPositionChanged(Me, e)
    End Sub


    ''' <summary>
    ''' With MouseFocus set, mouse movement over the control gives it keyboard focus, so Delete and
    ''' Ctrl reach it without a click; the message is then processed normally.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_MOUSEMOVE
                If Me.m_MouseFocus AndAlso Not (Me.Focused) Then
                    Me.Focus()
                End If
        End Select

        MyBase.WndProc(m)
    End Sub
    Public Property MouseFocus() As Boolean
        Get
            Return Me.m_MouseFocus
        End Get

        Set(ByVal Value As Boolean)
            Me.m_MouseFocus = Value
        End Set
    End Property

End Class
