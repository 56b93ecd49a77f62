' Draws a member in plan as a flat band: its length is what Line2DF.LengthF returns for the start
' and end points, and its width is the flange width. Setting either end point recomputes Rotation
' from Line2DF.AngleF, so Draw and HitTest both follow the points. They rotate the band about
' m_position by m_rotation. Draw fills the band, in translucent red for a failed, unselected
' section. For a selected member with its cover zone on, Draw also fills the cover polygon in
' unrotated drawing coordinates. Of the stored section sizes, Path uses only the flange width.
Imports TallaTra.Solrorel.Toolkit5

Partial Public Class PurlinPlanGraphic
    Inherits TallaTra.Solrorel.Toolkit5.UserControls.DesignView.MultibeamGraphic

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each overridden setter recomputes Rotation. The end-point setter runs last, so the angle
    ''' then comes from both given points.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm
    End Sub

    ''' <summary>
    ''' Besides the section sizes and flags, this also stores the polygon that CoverAreaPath fills
    ''' when the member is selected with its cover zone on.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, _
     ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, _
     ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single, ByVal backOfWebOnLeft As Boolean, ByVal dimensionVisible As Boolean, ByVal dimensionFromEaves As Boolean, _
     ByVal dimensionText As String, ByVal sectionFailed As Boolean, ByVal coverAreaPolygon As Drawing.Polygon2DF)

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
        Me._coverAreaPolygon = coverAreaPolygon
    End Sub

    ''' <summary>
    ''' Rotation is assigned after both end points, so the given angle replaces the one the
    ''' coordinate setters computed.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR, ByVal rotation As Single)

        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub

    ''' <summary>
    ''' This chains through the rotation constructor, so the given rotation, not the angle between
    ''' the points, is what stays after construction.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Drawing.Point3DR, ByVal endCoordinates_mm As Drawing.Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, _
      ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, _
      ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single, ByVal backOfWebOnLeft As Boolean, ByVal dimensionVisible As Boolean, ByVal dimensionFromEaves As Boolean, _
      ByVal dimensionText As String, ByVal sectionFailed As Boolean, ByVal rotation As Single, ByVal coverAreaPolygon As Drawing.Polygon2DF)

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
        Me._coverAreaPolygon = coverAreaPolygon
    End Sub

#Region "Public Properties"

    Public Overrides Property StartCoordinates_mm() As Drawing.Point3DR
        Get
            Return MyBase.StartCoordinates_mm
        End Get
        Set(ByVal value As Drawing.Point3DR)
            ' The base setter stores the point first, so AngleF below sees the new start with the
            ' current end. Because the angle is derived on every set, an angle given to a
            ' constructor is replaced once either end point is set again.
            MyBase.StartCoordinates_mm = value
            ' we've changed one of our coordinates, so we have to 
            ' update the rotation
            Me.Rotation = TallaTra.Drawing.Line2DF.AngleF(Me.m_startCoordinates_mm.ToPointF(), Me.m_endCoordinates_mm.ToPointF())
        End Set
    End Property

    Public Overrides Property EndCoordinates_mm() As Drawing.Point3DR
        Get
            Return MyBase.EndCoordinates_mm
        End Get
        Set(ByVal value As Drawing.Point3DR)
            ' Works the same way as the start setter, pairing the stored start with the new end.
            MyBase.EndCoordinates_mm = value
            ' we've changed one of our coordinates, so we have to 
            ' update the rotation
            Me.Rotation = TallaTra.Drawing.Line2DF.AngleF(Me.m_startCoordinates_mm.ToPointF(), Me.m_endCoordinates_mm.ToPointF())
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Checks the point against the bounding box of the band, rotated by m_rotation about
    ''' m_position as in Draw. The box is grown by 1/zoom on every side, so the margin shrinks as
    ''' zoom grows.
    ''' </summary>
    Public Overrides Function HitTest(ByVal zoom As Single, ByVal pt As Point) As Boolean

        Dim path As New Drawing2D.GraphicsPath()
        Dim mtx As New Drawing2D.Matrix()

        Dim pathBounds As RectangleF
        Using purlinPath As Drawing2D.GraphicsPath = Me.Path()
            pathBounds = purlinPath.GetBounds
        End Using
        ' Inflating the hit test box accounts for our hit test rectangle being of zero width and/or height, and 
        ' gives a little bit more tolerance
        pathBounds.Inflate(1 / zoom, 1 / zoom)
        ' Rectangle.Round rounds the position and size to whole units. At zoom 0.5 the 2-unit
        ' margin on each side survives this, while a 0.25 margin at zoom 4 can be lost to
        ' rounding.
        path.AddRectangle(Rectangle.Round(pathBounds))

        If (Me.m_rotation <> 0) Then mtx.RotateAt(Me.m_rotation, New PointF(CSng(Me.m_position.X), CSng(Me.m_position.Y)), Drawing2D.MatrixOrder.Append)

        path.Transform(mtx)
        mtx.Dispose()
        ' The point is tested by its integer X and Y, in the same space as the rotated box.
        Dim hit As Boolean = path.IsVisible(pt.X, pt.Y)
        path.Dispose()
        Return hit

    End Function

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)

        ' purlins lying along the axes are drawn without smoothing,
        ' rotated purlins are drawn with high quality smoothing

        Dim container As Drawing2D.GraphicsContainer = g.BeginContainer

        ' Mod on the Single angle gives 0 for 0, 90, 180 and -270, which turns smoothing off.
        ' Angles such as 45 or 90.5 leave a remainder and keep it on.
        If (Me.m_rotation Mod 90 = 0) Then
            g.SmoothingMode = Drawing2D.SmoothingMode.None
        Else
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        End If


        Dim path As Drawing2D.GraphicsPath
        Dim pen As Pen
        Dim b, coverBrush As Brush
        Dim oldTransform As Drawing2D.Matrix

        oldTransform = g.Transform

        If (Me.m_rotation <> 0) Then
            ' m is a second copy returned by g.Transform, so oldTransform keeps the unrotated
            ' transform for the cover zone below.
            Dim m As Drawing2D.Matrix = g.Transform
            m.RotateAt(m_rotation, New PointF(CSng(m_position.X), CSng(m_position.Y)), Drawing2D.MatrixOrder.Append)
            g.Transform = m
        End If

        path = Me.Path

        ' Only a failed section that is not selected gets the red fill, at alpha 150 of 255;
        ' otherwise the inherited FillAndDrawPath draws it.
        If (Me._sectionFailed = True AndAlso Me._selected = False) Then
            b = New SolidBrush(Color.FromArgb(150, 255, 0, 0))
            g.FillPath(b, path)
            pen = New Pen(Color.FromArgb(150, 255, 0, 0), -1)
            g.DrawPath(pen, path)
            pen.Dispose()
            b.Dispose()
        Else
            Me.FillAndDrawPath(g, path)
        End If
        path.Dispose()

        ' The cover zone shows only for a selected member whose _viewPurlinCoverZone is set. It is
        ' filled at alpha 25, far lighter than the member itself.
        If (Me._selected = True AndAlso Me._viewPurlinCoverZone = True) Then

            coverBrush = New SolidBrush(Color.FromArgb(25, 255, 0, 0))

            ' The cover polygon is given in the drawing's coordinates, so it is filled unrotated.
            If (Me.m_rotation <> 0) Then
                ' This puts back the transform saved before the rotation. With zero rotation g was
                ' never rotated, so this step and the disposal of oldTransform are skipped.
                g.Transform = oldTransform

                oldTransform.Dispose()
            End If

            ' The cover path is built fresh on each draw and disposed right after it is filled.
            path = Me.CoverAreaPath()

            g.FillPath(coverBrush, path)
            path.Dispose()
            coverBrush.Dispose()

        End If

        g.EndContainer(container)

    End Sub

    ''' <summary>
    ''' The band starts at m_position and runs along +x for the length, with the flange width as its
    ''' height. It is then shifted up by that width so it lies just above m_position, since y grows
    ''' downward. For a length of 5000 and a flange width of 70 it covers x to x+5000 and y-70 to y.
    ''' No rotation is applied here.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath

        Dim purlinPath As New Drawing2D.GraphicsPath
        Dim lineLength As Single
        Dim mtx As Drawing2D.Matrix
        Dim rect As RectangleF

        lineLength = TallaTra.Drawing.Line2DF.LengthF(Me.m_startCoordinates_mm.ToPointF(), Me.m_endCoordinates_mm.ToPointF())

        rect = New RectangleF(CSng(Me.m_position.X), CSng(Me.m_position.Y), lineLength, Me.m_flangeWidth_mm)

        With purlinPath

            .StartFigure()
            .AddRectangle(rect)
            .CloseFigure()

            mtx = New Drawing2D.Matrix
            mtx.Translate(0, -rect.Height)
            .Transform(mtx)

        End With

        ' The caller owns the returned path and must dispose it, as Draw and HitTest do.
        Return purlinPath

    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Builds one closed figure from the cover polygon's points in their given order, in the
    ''' drawing's coordinates (not turned with the purlin).
    ''' </summary>
    Private Function CoverAreaPath() As System.Drawing.Drawing2D.GraphicsPath

        Dim path As New Drawing2D.GraphicsPath

        With path

            .StartFigure()
            .AddPolygon(Me._coverAreaPolygon.ToPointsF)
            .CloseFigure()

        End With

        Return path

    End Function

#End Region

End Class
