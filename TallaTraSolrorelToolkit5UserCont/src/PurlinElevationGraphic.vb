' Draws the cross-section of a thin-walled lipped channel with a stepped web as one closed
' GraphicsPath, with the web on the left or, turned half a turn, on the right. Path builds the
' outline from the stored section sizes, and both Draw and HitTest start from it. Draw rotates the
' graphics by m_rotation degrees about m_position and fills the outline. A failed, unselected
' section is filled in translucent red; otherwise the inherited FillAndDrawPath draws it. Draw
' then adds the dimension marker from DrawDimension when it is switched on. HitTest checks a point
' against the rotated bounding box of the same outline.
Imports TallaTra.Solrorel.Toolkit5

Partial Public Class PurlinElevationGraphic
    Inherits TallaTra.Solrorel.Toolkit5.UserControls.DesignView.MultibeamGraphic

    ''' <summary>
    ''' Every other constructor chains to this one, directly or through the two-point constructor,
    ''' so the base initialisation runs first in each case.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The end points are assigned through their properties rather than the fields, so whatever
    ''' those setters do also happens during construction.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm
    End Sub

    ''' <summary>
    ''' Section depth and flange width go through their properties, while the other sizes and flags
    ''' are written straight to the fields. Path rebuilds the outline from these fields on each
    ''' call, so nothing derived from them is stored here.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, _
     ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, _
     ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single, ByVal backOfWebOnLeft As Boolean, ByVal dimensionVisible As Boolean, ByVal dimensionFromEaves As Boolean, _
     ByVal dimensionText As String, ByVal sectionFailed As Boolean)

        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_middleWebHeight_mm = middleWebHeight_mm
        Me.m_thickness_mm = thickness_mm
        Me.m_lipWidth_mm = lipWidth_mm
        Me.m_lipHeight_mm = lipHeight_mm
        Me.m_webArcRadiusOuter_mm = webArcRadiusOuter_mm
        Me.m_webArcRadiusInner_mm = webArcRadiusInner_mm
        Me.m_flangeArcRadiusOuter_mm = flangeArcRadiusOuter_mm
        Me.m_flangeArcRadiusInner_mm = flangeArcRadiusInner_mm
        Me.m_webIndent_mm = webIndent_mm
        Me.m_outerWebHeight_mm = outerWebHeight_mm
        Me._backOfWebOnLeft = backOfWebOnLeft
        Me._dimensionVisible = dimensionVisible
        Me._dimensionFromEaves = dimensionFromEaves
        Me._dimensionText = dimensionText
        Me._sectionFailed = sectionFailed
    End Sub


    ''' <summary>
    ''' Rotation is assigned after both end points, so it is the last value written to the angle
    ''' during construction.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub

    ''' <summary>
    ''' Same as the full constructor above, but it chains through the rotation constructor, so the
    ''' angle is set before the section sizes; the outline itself does not use the angle.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, _
      ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, _
      ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single, ByVal backOfWebOnLeft As Boolean, ByVal dimensionVisible As Boolean, ByVal dimensionFromEaves As Boolean, _
      ByVal dimensionText As String, ByVal sectionFailed As Boolean, ByVal rotation As Single)

        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_middleWebHeight_mm = middleWebHeight_mm
        Me.m_thickness_mm = thickness_mm
        Me.m_lipWidth_mm = lipWidth_mm
        Me.m_lipHeight_mm = lipHeight_mm
        Me.m_webArcRadiusOuter_mm = webArcRadiusOuter_mm
        Me.m_webArcRadiusInner_mm = webArcRadiusInner_mm
        Me.m_flangeArcRadiusOuter_mm = flangeArcRadiusOuter_mm
        Me.m_flangeArcRadiusInner_mm = flangeArcRadiusInner_mm
        Me.m_webIndent_mm = webIndent_mm
        Me.m_outerWebHeight_mm = outerWebHeight_mm
        Me._backOfWebOnLeft = backOfWebOnLeft
        Me._dimensionVisible = dimensionVisible
        Me._dimensionFromEaves = dimensionFromEaves
        Me._dimensionText = dimensionText
        Me._sectionFailed = sectionFailed
    End Sub

#Region "Public Methods"

    ''' <summary>
    ''' Tests against the bounding rectangle of the outline, not the outline itself. A point in the
    ''' open gap between the lips therefore still counts as a hit. The box is rotated about
    ''' m_position by m_rotation, the same pivot and angle that Draw uses.
    ''' </summary>
    Public Overrides Function HitTest(ByVal zoom As Single, ByVal pt As Point) As Boolean

        Dim path As New Drawing2D.GraphicsPath()
        Dim mtx As New Drawing2D.Matrix()

        ' Path returns a new GraphicsPath on every call, so the Using block disposes it once its
        ' bounds have been read.
        Using profile As Drawing2D.GraphicsPath = Me.Path
            path.AddRectangle(profile.GetBounds)
        End Using

        ' With zero rotation the matrix stays the identity, and the Transform call below leaves
        ' the box where it is.
        If (Me.m_rotation <> 0) Then mtx.RotateAt(Me.m_rotation, New PointF(CSng(Me.m_position.X), CSng(Me.m_position.Y)), Drawing2D.MatrixOrder.Append)

        path.Transform(mtx)
        Dim hit As Boolean = path.IsVisible(pt)
        path.Dispose()
        mtx.Dispose()
        Return hit

    End Function

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)

        ' The container saves the graphics state. The smoothing mode and rotated transform set
        ' below, and the text hint that DrawDimension sets, are all undone by EndContainer at the
        ' end.
        Dim container As Drawing2D.GraphicsContainer = g.BeginContainer

        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        Dim path As Drawing2D.GraphicsPath
        Dim pen As Pen
        Dim b As Brush
        Dim oldTransform As Drawing2D.Matrix

        oldTransform = g.Transform

        If (Me.m_rotation <> 0) Then
            ' g.Transform hands back a copy, and m is that same copy under another name. Rotating
            ' m therefore also changes oldTransform, and assigning oldTransform back to g applies
            ' the rotation.
            Dim m As Drawing2D.Matrix = oldTransform
            m.RotateAt(m_rotation, New PointF(CSng(m_position.X), CSng(m_position.Y)), Drawing2D.MatrixOrder.Append)
            g.Transform = oldTransform
        End If

        ' The outline is built unrotated; the turn comes only from the graphics transform set
        ' above.
        path = Me.Path

        ' Only a failed section that is not selected gets the red fill, at alpha 150 of 255; a
        ' selected failed section goes through FillAndDrawPath like any other.
        If (Me._sectionFailed = True AndAlso Me._selected = False) Then
            b = New SolidBrush(Color.FromArgb(150, 255, 0, 0))
            If (IsNothing(b) = False) Then g.FillPath(b, path)
            b.Dispose()
            pen = New Pen(Color.FromArgb(150, 255, 0, 0), -1)
            If (IsNothing(pen) = False) Then g.DrawPath(pen, path)
            pen.Dispose()
        Else
            Me.FillAndDrawPath(g, path)
        End If
        ' Draw owns the path that Path returned and disposes it as soon as it has been drawn.
        path.Dispose()

        ' The marker is drawn while the rotated transform is still in place, so it turns with the
        ' section.
        If (Me._dimensionVisible = True) Then Me.DrawDimension(g)


        g.EndContainer(container)

    End Sub

    ''' <summary>
    ''' Places the outer face of the web on x = m_position.X and the outer face of the top flange on
    ''' y = m_position.Y. The flanges run right by the flange width, and the section grows downward
    ''' by the depth. Each corner arc sits in a square of side twice its radius. The straight runs
    ''' are the member sizes less the corner radii, and on the inner faces also less the wall
    ''' thickness. The sizes must leave every straight run at zero or more, or those segments run
    ''' backwards and the outline crosses itself.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath

        Dim purlinPath As New Drawing2D.GraphicsPath()
        Dim point1, point2, point3, point4, point5, point6, point7, point8, point9, point10, point11, point12 As PointF
        Dim point13, point14, point15, point16, point17, point18, point19, point20, point21, point22, point23, point24 As PointF
        Dim point25, point26, point27, point28, point29, point30, point31, point32, point33, point34, point35, point36 As PointF
        Dim point37, point38, point39, point40, point41, point42, point43, point44, point45, point46, point47, point48 As PointF
        Dim flangeInnerWidth, lipInnerHeight, lipInnerWidth, webInnerHeight, webIndentInner, flangeOuterWidth, lipOuterHeight, lipOuterWidth, webOuterHeight, slopedWebRise As Single
        Dim innerArcFlangeBottomRightRectangle, innerArcFlangeRectangle, innerBottomCornerFlangeTopRectangle, innerArcLipRectangle, innerArcWebRectangle, innerArcRectangle As RectangleF
        Dim outerArcFlangeBottomRightRectangle, outerArcFlangeTopRightRectangle, outerBottomRightCornerFlangeTopRectangle, outerArcLipRectangle, outerArcWebBottomRectangle, outerArcRectangle As RectangleF


        ' The origin is held as Integers, so it falls on whole units while every size added to it
        ' stays Single.
        Dim x As Integer = Me.m_position.X
        Dim y As Integer = Me.m_position.Y

        Dim mtx As Drawing2D.Matrix

        ' This is the straight outer run of each flange between the web corner arc and the
        ' flange-to-lip arc. With a flange width of 70 and outer radii of 5 and 5 it is 60,
        ' running from x+5 to x+65.
        flangeOuterWidth = Me.m_flangeWidth_mm - (Me.m_webArcRadiusOuter_mm + Me.m_flangeArcRadiusOuter_mm)
        ' The inner face starts one thickness in from the web and stops one thickness short of the
        ' lip, so it loses two thicknesses more. Width 70, inner radii 3 and 3 and thickness 2
        ' give 70-6-4 = 60, running from x+5 to x+65.
        flangeInnerWidth = Me.m_flangeWidth_mm - (Me.m_webArcRadiusInner_mm + Me.m_flangeArcRadiusInner_mm) - (Me.m_thickness_mm * 2)

        ' Two outer radii are taken off because the lip's outer face has an arc at each end. A lip
        ' height of 20 with a radius of 5 leaves 10, from y+5 to y+15.
        lipOuterHeight = Me.m_lipHeight_mm - (Me.m_flangeArcRadiusOuter_mm * 2)
        ' Same idea on the inner face, less two thicknesses: 20-6-4 = 10 with the example sizes.
        lipInnerHeight = Me.m_lipHeight_mm - (Me.m_flangeArcRadiusInner_mm * 2) - (Me.m_thickness_mm * 2)
        ' The lip's turned-back return loses one outer radius to its arc, so the return ends at x
        ' + flange width - lip width (point6).
        lipOuterWidth = Me.m_lipWidth_mm - Me.m_flangeArcRadiusOuter_mm
        lipInnerWidth = Me.m_lipWidth_mm - Me.m_flangeArcRadiusInner_mm - Me.m_thickness_mm

        ' This is the straight outer web from the corner arc to where the first slope starts. An
        ' outer web height of 60 with a radius of 5 leaves 55.
        webOuterHeight = Me.m_outerWebHeight_mm - Me.m_webArcRadiusOuter_mm
        webInnerHeight = Me.m_outerWebHeight_mm - Me.m_webArcRadiusInner_mm - Me.m_thickness_mm

        ' Gives the vertical height of each sloped segment of the stepped web: the depth less both
        ' straight outer parts and the middle part, split between the two slopes. Depth 200, outer
        ' web 60 and middle 40 give (200-120-40)/2 = 20. Both web faces then change direction at
        ' y+60, y+80, y+120 and y+140.
        slopedWebRise = ((Me.m_sectionDepth_mm - (Me.m_outerWebHeight_mm * 2) - Me.m_middleWebHeight_mm) / 2)

        ' Points 42 and 46 also step the outer face by the web indent less one thickness, so both
        ' web faces move sideways by the same amount.
        webIndentInner = Me.m_webIndent_mm - Me.m_thickness_mm

        ' The inner squares are pushed in by one thickness from the matching outer ones, so the
        ' inner arcs stay concentric with the wall.
        outerArcRectangle = New RectangleF(x + 0, y + 0, Me.m_webArcRadiusOuter_mm * 2, Me.m_webArcRadiusOuter_mm * 2)
        innerArcRectangle = New RectangleF(x + Me.m_thickness_mm, y + Me.m_thickness_mm, Me.m_webArcRadiusInner_mm * 2, Me.m_webArcRadiusInner_mm * 2)

        ' The square's top is two radii above the bottom face, so the arc ends exactly on y +
        ' depth.
        outerArcWebBottomRectangle = New RectangleF(x + 0, y + Me.m_sectionDepth_mm - (Me.m_webArcRadiusOuter_mm * 2), Me.m_webArcRadiusOuter_mm * 2, Me.m_webArcRadiusOuter_mm * 2)
        innerArcWebRectangle = New RectangleF(x + Me.m_thickness_mm, y + (Me.m_sectionDepth_mm - (Me.m_webArcRadiusInner_mm * 2) - Me.m_thickness_mm), Me.m_webArcRadiusInner_mm * 2, Me.m_webArcRadiusInner_mm * 2)

        outerArcFlangeTopRightRectangle = New RectangleF(x + Me.m_flangeWidth_mm - (Me.m_flangeArcRadiusOuter_mm * 2), y + 0, Me.m_flangeArcRadiusOuter_mm * 2, Me.m_flangeArcRadiusOuter_mm * 2)
        innerArcFlangeRectangle = New RectangleF(x + Me.m_flangeWidth_mm - (Me.m_flangeArcRadiusInner_mm * 2) - Me.m_thickness_mm, y + Me.m_thickness_mm, Me.m_flangeArcRadiusInner_mm * 2, Me.m_flangeArcRadiusInner_mm * 2)

        outerArcFlangeBottomRightRectangle = New RectangleF(x + Me.m_flangeWidth_mm - (Me.m_flangeArcRadiusOuter_mm * 2), y + Me.m_sectionDepth_mm - (Me.m_flangeArcRadiusOuter_mm * 2), Me.m_flangeArcRadiusOuter_mm * 2, Me.m_flangeArcRadiusOuter_mm * 2)
        innerArcFlangeBottomRightRectangle = New RectangleF((x + (Me.m_flangeWidth_mm - Me.m_thickness_mm)) - (Me.m_flangeArcRadiusInner_mm * 2), y + ((Me.m_sectionDepth_mm - (Me.m_flangeArcRadiusInner_mm * 2)) - Me.m_thickness_mm), Me.m_flangeArcRadiusInner_mm * 2, Me.m_flangeArcRadiusInner_mm * 2)

        outerArcLipRectangle = New RectangleF(x + Me.m_flangeWidth_mm - (Me.m_flangeArcRadiusOuter_mm * 2), y + Me.m_lipHeight_mm - (Me.m_flangeArcRadiusOuter_mm * 2), Me.m_flangeArcRadiusOuter_mm * 2, Me.m_flangeArcRadiusOuter_mm * 2)
        innerArcLipRectangle = New RectangleF((x + (Me.m_flangeWidth_mm - Me.m_thickness_mm)) - (Me.m_flangeArcRadiusInner_mm * 2), y + Me.m_lipHeight_mm - (Me.m_flangeArcRadiusInner_mm * 2) - Me.m_thickness_mm, Me.m_flangeArcRadiusInner_mm * 2, Me.m_flangeArcRadiusInner_mm * 2)

        ' The bottom-lip squares mirror the top-lip ones about mid-depth. The outer one starts lip
        ' height above the bottom face, and the inner one starts one thickness lower.
        outerBottomRightCornerFlangeTopRectangle = New RectangleF(x + Me.m_flangeWidth_mm - (Me.m_flangeArcRadiusOuter_mm * 2), y + Me.m_sectionDepth_mm - Me.m_lipHeight_mm, Me.m_flangeArcRadiusOuter_mm * 2, Me.m_flangeArcRadiusOuter_mm * 2)
        innerBottomCornerFlangeTopRectangle = New RectangleF((x + (Me.m_flangeWidth_mm - Me.m_thickness_mm)) - (Me.m_flangeArcRadiusInner_mm * 2), y + Me.m_sectionDepth_mm - (Me.m_lipHeight_mm - Me.m_thickness_mm), Me.m_flangeArcRadiusInner_mm * 2, Me.m_flangeArcRadiusInner_mm * 2)

        '' The points are numbered in the order in which they are joined by the path

        ' top flange
        point1 = New PointF(x + Me.m_webArcRadiusOuter_mm, y + 0)
        ' The top flange runs from the end of the web corner arc to where the top-right arc
        ' begins, x+5 to x+65 with the example sizes.
        point2 = New PointF(point1.X + flangeOuterWidth, point1.Y)

        ' top lip
        point3 = New PointF(x + Me.m_flangeWidth_mm, y + Me.m_flangeArcRadiusOuter_mm)
        ' The outer lip face runs down from the end of the corner arc to the start of the lip-end
        ' arc.
        point4 = New PointF(x + Me.m_flangeWidth_mm, point3.Y + lipOuterHeight)
        point5 = New PointF(x + Me.m_flangeWidth_mm - Me.m_flangeArcRadiusOuter_mm, y + Me.m_lipHeight_mm)
        point6 = New PointF(x + Me.m_flangeWidth_mm - Me.m_flangeArcRadiusOuter_mm - lipOuterWidth, y + Me.m_lipHeight_mm)
        ' A repeated point makes the next segment start where the last one ended. The lip end then
        ' steps up by one thickness, from the outer return to the inner return.
        point7 = New PointF(point6.X, point6.Y)
        point8 = New PointF(point6.X, point6.Y - Me.m_thickness_mm)
        point9 = New PointF(point8.X, point8.Y)
        point10 = New PointF(point8.X + lipInnerWidth, point8.Y)
        ' Gives the lower end of the inner lip face, at lip height - inner radius - thickness:
        ' y+15 with lip height 20, inner radius 3 and thickness 2. The face runs up to y+5 at
        ' point12.
        point11 = New PointF(x + Me.m_flangeWidth_mm - Me.m_thickness_mm, y + lipInnerHeight + Me.m_flangeArcRadiusInner_mm + Me.m_thickness_mm)
        point12 = New PointF(point11.X, point11.Y - lipInnerHeight)

        ' inside of the top flange
        point13 = New PointF(x + Me.m_flangeWidth_mm - Me.m_thickness_mm - Me.m_flangeArcRadiusInner_mm, y + Me.m_thickness_mm)
        ' The inner face of the top flange is traced right to left, against the direction of the
        ' outer face.
        point14 = New PointF(x + Me.m_webArcRadiusInner_mm + Me.m_thickness_mm, y + Me.m_thickness_mm)

        ' inside of the web
        point15 = New PointF(x + Me.m_thickness_mm, y + Me.m_thickness_mm + Me.m_webArcRadiusInner_mm)
        ' The inner web runs down from its corner arc. Its first straight part ends at y+60 in the
        ' example, level with the outer face's break.
        point16 = New PointF(x + Me.m_thickness_mm, point15.Y + webInnerHeight)
        point17 = New PointF(point16.X, point16.Y)
        ' The inner web steps right by the inner indent over one slope height, runs straight for
        ' the middle height, then steps back.
        point18 = New PointF(point17.X + webIndentInner, point16.Y + slopedWebRise)
        point19 = New PointF(point18.X, point18.Y)
        point20 = New PointF(point19.X, point19.Y + Me.m_middleWebHeight_mm)
        point21 = New PointF(point20.X, point20.Y)
        point22 = New PointF(point20.X - webIndentInner, point20.Y + slopedWebRise)
        point23 = New PointF(point22.X, point22.Y)
        point24 = New PointF(point22.X, point22.Y + webInnerHeight)

        ' inside of the bottom flange
        point25 = New PointF(x + Me.m_thickness_mm + Me.m_webArcRadiusInner_mm, y + Me.m_sectionDepth_mm - Me.m_thickness_mm)
        ' The inner face of the bottom flange is traced left to right and stops one inner radius
        ' and one thickness short of the flange's outer edge.
        point26 = New PointF(point25.X + flangeInnerWidth, y + Me.m_sectionDepth_mm - Me.m_thickness_mm)

        ' bottom lip
        point27 = New PointF(x + Me.m_flangeWidth_mm - Me.m_thickness_mm, y + Me.m_sectionDepth_mm - Me.m_thickness_mm - Me.m_flangeArcRadiusInner_mm)
        point28 = New PointF(point27.X, point27.Y - lipInnerHeight)
        ' Gives the top of the bottom lip's inner face, at depth - lip height + thickness. The
        ' inner return then runs left by the inner return width.
        point29 = New PointF(x + Me.m_flangeWidth_mm - Me.m_thickness_mm - Me.m_flangeArcRadiusInner_mm, y + Me.m_sectionDepth_mm - Me.m_thickness_mm - lipInnerHeight - (Me.m_flangeArcRadiusInner_mm * 2))
        point30 = New PointF(point29.X - lipInnerWidth, point29.Y)
        point31 = New PointF(point30.X, point30.Y)
        point32 = New PointF(point31.X, point31.Y - Me.m_thickness_mm)
        point33 = New PointF(point32.X, point32.Y)
        point34 = New PointF(point33.X + lipInnerWidth, point32.Y)
        ' The outer bottom-lip face starts one outer radius below the top of the lip, depth - lip
        ' height + outer radius.
        point35 = New PointF(x + Me.m_flangeWidth_mm, y + Me.m_sectionDepth_mm - Me.m_lipHeight_mm + Me.m_flangeArcRadiusOuter_mm)
        point36 = New PointF(point35.X, point35.Y + lipOuterHeight)

        ' bottom flange
        point37 = New PointF(x + Me.m_flangeWidth_mm - Me.m_flangeArcRadiusOuter_mm, y + Me.m_sectionDepth_mm)
        ' The bottom flange is traced right to left, back toward the web.
        point38 = New PointF(x + Me.m_webArcRadiusOuter_mm, y + Me.m_sectionDepth_mm)

        ' outside of the web
        point39 = New PointF(x + 0, y + Me.m_sectionDepth_mm - Me.m_webArcRadiusOuter_mm)
        ' The outer web is traced upward, so every step subtracts. With the example sizes it goes
        ' 195, 140, 120, 80, 60, then 5, where the first arc began.
        point40 = New PointF(point39.X, point39.Y - webOuterHeight)
        point41 = New PointF(point40.X, point40.Y)
        ' The outer face steps right by the web indent less one thickness, the same amount as the
        ' inner face.
        point42 = New PointF(point41.X + Me.m_webIndent_mm - Me.m_thickness_mm, point40.Y - slopedWebRise)
        point43 = New PointF(point42.X, point42.Y)
        point44 = New PointF(point43.X, point43.Y - Me.m_middleWebHeight_mm)
        point45 = New PointF(point44.X, point44.Y)
        point46 = New PointF(point45.X - Me.m_webIndent_mm + Me.m_thickness_mm, point45.Y - slopedWebRise)
        point47 = New PointF(point46.X, point46.Y)
        point48 = New PointF(point46.X, point46.Y - webOuterHeight)


        With purlinPath

            ' One figure walks the whole wall boundary. It follows the outside of the top flange
            ' and lip, comes back along the inner faces of the top lip, top flange, web, bottom
            ' flange and bottom lip, then goes round the outside of the bottom lip, bottom flange
            ' and web. Outer corners have positive, clockwise-on-screen sweeps; inner corners have
            ' negative sweeps so they run in the direction of travel.
            .StartFigure()

            ' Starting at the left edge (-180) and sweeping 90 ends at the top of the square,
            ' which is point1.
            .AddArc(outerArcRectangle, -180, 90)
            .AddLine(point1, point2)

            .AddArc(outerArcFlangeTopRightRectangle, -90, 90)

            .AddLine(point3, point4)

            .AddArc(outerArcLipRectangle, 0, 90)

            .AddLine(point5, point6)
            .AddLine(point7, point8)
            .AddLine(point9, point10)

            ' The negative sweep runs from the bottom of the square (90) back to its right side
            ' (0), carrying the path from point10 up to point11.
            .AddArc(innerArcLipRectangle, 90, -90)

            .AddLine(point11, point12)

            .AddArc(innerArcFlangeRectangle, 0, -90)

            .AddLine(point13, point14)

            .AddArc(innerArcRectangle, -90, -90)

            .AddLine(point15, point16)
            .AddLine(point17, point18)
            .AddLine(point19, point20)
            .AddLine(point21, point22)
            .AddLine(point23, point24)

            .AddArc(innerArcWebRectangle, -180, -90)

            .AddLine(point25, point26)

            .AddArc(innerArcFlangeBottomRightRectangle, 90, -90)
            .AddLine(point27, point28)
            .AddArc(innerBottomCornerFlangeTopRectangle, 0, -90)
            .AddLine(point29, point30)
            .AddLine(point31, point32)
            .AddLine(point33, point34)

            .AddArc(outerBottomRightCornerFlangeTopRectangle, -90, 90)

            .AddLine(point35, point36)

            .AddArc(outerArcFlangeBottomRightRectangle, 0, 90)

            '' End of bottom right corner
            '' Start of bottom left corner

            .AddLine(point37, point38)

            .AddArc(outerArcWebBottomRectangle, 90, 90)

            .AddLine(point39, point40)
            .AddLine(point41, point42)
            .AddLine(point43, point44)
            .AddLine(point45, point46)
            .AddLine(point47, point48)

            ' Closes from point48 back to the start of the first arc at (x, y + outer web radius).
            ' With consistent sizes the two coincide, so the closing segment has zero length.
            .CloseFigure()


            ' Turns the finished outline half a turn so the web face stays on m_position.X and the
            ' flanges point left, within the same vertical band. Translating up by the bounds
            ' height H, then rotating 180 about m_position, maps (x, y) to (x, y+H). For a path
            ' 200 high and 70 wide, it maps (x+70, y+200) to (x-70, y).
            If (Me._backOfWebOnLeft = False) Then

                mtx = New Drawing2D.Matrix
                mtx.Translate(0, -purlinPath.GetBounds.Height)
                mtx.RotateAt(180, New PointF(CSng(Me.m_position.X), CSng(Me.m_position.Y)), Drawing2D.MatrixOrder.Append)
                .Transform(mtx)

            End If

        End With


        ' The caller owns the returned path and must dispose it, as Draw and HitTest do.
        Return purlinPath

    End Function

    ''' <summary>
    ''' Draws a marker anchored at m_position: a vertical line, a horizontal line the width of the
    ''' text, a filled arrowhead pointing back at the vertical line, and the text itself. All
    ''' offsets come from the measured text size and two fixed spacings, in the units of g's current
    ''' transform.
    ''' </summary>
    Public Sub DrawDimension(ByVal g As System.Drawing.Graphics)

        Dim pen As New Pen(Color.Black, -1)
        Dim bottomDimensionTextPoint, centreDimensionTextPoint, lowerPoint, leftDimensionLinePoint, leftDimensionEndLinePoint, lowerLinePoint, upperPoint As PointF
        Dim rightDimensionLinePoint, rightDimensionEndLinePoint As PointF
        Dim arrowPoints() As PointF
        Dim width As SizeF
        Dim font As Font

        Dim offsetFromCentroid As Integer
        Dim spaceBetweenMeasures As Integer

        ' The hint is set on g directly. When called from Draw the container restores it, but a
        ' direct caller keeps the anti-aliased hint afterwards.
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        ' This is the arrowhead's length along the horizontal line, measured from its tip.
        offsetFromCentroid = 100

        ' The spacing is used twice: as the arrowhead's half-width (20 each side, 40 across) and
        ' as the gap between the text and the horizontal line.
        spaceBetweenMeasures = 20

        Dim x As Integer = Me.m_position.X
        Dim y As Integer = Me.m_position.Y

        font = New Font("Tahoma", 90, FontStyle.Regular, GraphicsUnit.Pixel)

        ' The measured width sets the horizontal line's length and the text's left edge. The
        ' measured height sets the vertical line's length and the text's height above the line.
        width = g.MeasureString(Me._dimensionText, font)

        'vertical dimension line
        upperPoint = New PointF(x, y)
        ' y grows downward, so subtracting moves up. With a measured height of 100 the vertical
        ' line runs from y up to y-200, and the horizontal line sits at y-50.
        lowerPoint = New PointF(upperPoint.X, upperPoint.Y - (width.Height * 2))

        'centre of the dimension line beside the text
        centreDimensionTextPoint = New PointF(upperPoint.X, upperPoint.Y - (width.Height / 2))

        'tip of the arrow
        lowerLinePoint = centreDimensionTextPoint
        rightDimensionLinePoint = centreDimensionTextPoint

        ' The line goes left when _backOfWebOnLeft equals _dimensionFromEaves and right when they
        ' differ. Between them the two tests cover all four combinations, so one branch always
        ' runs and every point below is set.
        If (Me._backOfWebOnLeft = True AndAlso Me._dimensionFromEaves = True) OrElse (Me._backOfWebOnLeft = False AndAlso Me._dimensionFromEaves = False) Then

            leftDimensionLinePoint = New PointF((centreDimensionTextPoint.X - width.Width), centreDimensionTextPoint.Y)

            ' The text's top-left corner sits one text width left of the vertical line and a text
            ' height plus 20 above the line. The text's right edge therefore meets the vertical
            ' line, and its bottom sits 20 above the horizontal line.
            bottomDimensionTextPoint = New PointF(leftDimensionLinePoint.X, leftDimensionLinePoint.Y - (width.Height + spaceBetweenMeasures))

            ' The arrowhead's base corners sit 100 left of the tip, 20 above and 20 below the
            ' line.
            leftDimensionEndLinePoint = New PointF((centreDimensionTextPoint.X - offsetFromCentroid), (centreDimensionTextPoint.Y - spaceBetweenMeasures))

            rightDimensionEndLinePoint = New PointF((centreDimensionTextPoint.X - offsetFromCentroid), (centreDimensionTextPoint.Y + spaceBetweenMeasures))

        ElseIf (Me._backOfWebOnLeft = True AndAlso Me._dimensionFromEaves = False) OrElse (Me._backOfWebOnLeft = False AndAlso Me._dimensionFromEaves = True) Then

            leftDimensionLinePoint = New PointF((centreDimensionTextPoint.X + width.Width), centreDimensionTextPoint.Y)

            ' In this branch the text starts at the vertical line and runs right, again with its
            ' bottom 20 above the horizontal line.
            bottomDimensionTextPoint = New PointF(centreDimensionTextPoint.X, (centreDimensionTextPoint.Y - (width.Height + spaceBetweenMeasures)))

            ' The base corners are mirrored, 100 to the right of the tip.
            leftDimensionEndLinePoint = New PointF((centreDimensionTextPoint.X + offsetFromCentroid), (centreDimensionTextPoint.Y - spaceBetweenMeasures))

            rightDimensionEndLinePoint = New PointF((centreDimensionTextPoint.X + offsetFromCentroid), (centreDimensionTextPoint.Y + spaceBetweenMeasures))

        End If

        'draw the vertical dimension line
        g.DrawLine(pen, upperPoint, lowerPoint)
        'draw the dimension line beside the text
        g.DrawLine(pen, centreDimensionTextPoint, leftDimensionLinePoint)

        'draw the arrow
        arrowPoints = {lowerLinePoint, leftDimensionEndLinePoint, rightDimensionLinePoint, rightDimensionEndLinePoint, _
            leftDimensionEndLinePoint}

        ' The five points outline a triangle. Its tip is at centreDimensionTextPoint, which is
        ' listed twice, and its 40-wide base lies 100 along the horizontal line.
        g.FillPolygon(Brushes.Black, arrowPoints)

        'draw the overall section dimension
        g.DrawString(Me._dimensionText, font, Brushes.Black, bottomDimensionTextPoint)

        ' The font and pen are created here, so they are disposed here; the shared Brushes.Black
        ' is not.
        font.Dispose()
        pen.Dispose()

    End Sub

#End Region

End Class
