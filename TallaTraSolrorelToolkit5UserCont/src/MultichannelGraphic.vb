''' <summary>
''' Multichannel graphic
''' </summary>
Public Class MultichannelGraphic
    Inherits ShapeGraphic
    'multichannel member data
    Protected m_sectionDepth_mm As Single
    Protected m_flangeWidth_mm As Single
    Protected m_thickness_mm As Single
    Protected m_lipHeight_mm As Single
    ''' <summary>
    ''' The outer radius rounds the outside corners of the outline built in Path and the inner
    ''' radius rounds the inside corners. If twice a radius (plus twice the thickness for the inner
    ''' runs) exceeds the width or depth, the straight lengths derived in Path go negative and those
    ''' lines run backwards.
    ''' </summary>
    Protected m_arcRadiusOuter_mm As Single
    Protected m_arcRadiusInner_mm As Single
    ''' <summary>
    ''' Gets the maximum depth of the section from the deepest web
    ''' </summary>
    Public Property SectionDepth_mm() As Single
        Get
            Return m_sectionDepth_mm
        End Get
        Set(ByVal value As Single)
            ' m_size holds whole numbers, so CInt rounds the depth with banker's rounding (12.5
            ' becomes 12, 13.5 becomes 14). Only this setter and FlangeWidth_mm's keep m_size in
            ' step, which is why the dimension constructors assign these two through the
            ' properties.
            m_sectionDepth_mm = value
            'set size height from sectionDepth
            m_size.Height = CInt(m_sectionDepth_mm)
        End Set
    End Property
    ''' <summary>
    ''' Gets the overall width of the flange
    ''' </summary>
    Public Property FlangeWidth_mm() As Single
        Get
            Return m_flangeWidth_mm
        End Get
        Set(ByVal value As Single)
            ' Width follows the flange width the same way Height follows the depth, e.g. 75.6 mm
            ' gives a Width of 76.
            m_flangeWidth_mm = value
            'set size width from flangeWidth
            m_size.Width = CInt(m_flangeWidth_mm)
        End Set
    End Property
    ''' <summary>
    ''' Gets the material thickness
    ''' </summary>
    Public Property Thickness_mm() As Single
        Get
            Return m_thickness_mm
        End Get
        Set(ByVal value As Single)
            m_thickness_mm = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the height of the lip
    ''' </summary>
    Public Property LipHeight_mm() As Single
        Get
            Return m_lipHeight_mm
        End Get
        Set(ByVal value As Single)
            m_lipHeight_mm = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the outer arc radius
    ''' </summary>
    Public Property ArcRadiusOuter_mm() As Single
        Get
            Return m_arcRadiusOuter_mm
        End Get
        Set(ByVal value As Single)
            m_arcRadiusOuter_mm = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the inner arc radius
    ''' </summary>
    Public Property ArcRadiusInner_mm() As Single
        Get
            ArcRadiusInner_mm = m_arcRadiusInner_mm
        End Get
        Set(ByVal value As Single)
            m_arcRadiusInner_mm = value
        End Set
    End Property
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal graphicPosition As Point)
        Me.New()
        'initialse member data
        m_position = graphicPosition
    End Sub
    ''' <summary>
    ''' Chaining to the Point constructor sets m_position first. Depth and width then go through
    ''' their properties so m_size follows them, while the other four dimensions are written
    ''' straight into their fields.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal thickness_mm As Single, ByVal lipHeight_mm As Single, ByVal arcRadiusOuter_mm As Single, ByVal arcRadiusInner_mm As Single)
        Me.new(graphicPosition)
        'initialse member data
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        m_thickness_mm = thickness_mm
        m_lipHeight_mm = lipHeight_mm
        m_arcRadiusOuter_mm = arcRadiusOuter_mm
        m_arcRadiusInner_mm = arcRadiusInner_mm
    End Sub
    Public Sub New(ByVal graphicPosition As Point, ByVal rotation As Single)
        Me.New()
        'initialse member data
        m_position = graphicPosition
        Me.Rotation = rotation
    End Sub
    ''' <summary>
    ''' Same as the six-dimension constructor, but it chains through the rotation constructor, so
    ''' position and rotation are stored before any dimension.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal thickness_mm As Single, ByVal lipHeight_mm As Single, ByVal arcRadiusOuter_mm As Single, ByVal arcRadiusInner_mm As Single, ByVal rotation As Single)
        Me.new(graphicPosition, rotation)
        'initialse member data
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        m_thickness_mm = thickness_mm
        m_lipHeight_mm = lipHeight_mm
        m_arcRadiusOuter_mm = arcRadiusOuter_mm
        m_arcRadiusInner_mm = arcRadiusInner_mm
    End Sub
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim segmentContainer As System.Drawing.Drawing2D.GraphicsContainer
        ' The smoothing mode and transform changed below are undone by EndContainer at the end, so
        ' later drawing with g is not rotated or re-smoothed by this shape.
        segmentContainer = g.BeginContainer
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        Dim shapePath As System.Drawing.Drawing2D.GraphicsPath
        Dim matrix As System.Drawing.Drawing2D.Matrix = g.Transform
        ' The copied transform gets the rotation appended, pivoting on m_position, so the outline
        ' turns about that point in the caller's coordinate space. At zero rotation g's transform
        ' is left untouched.
        If Not m_rotation = 0.0F Then
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), System.Drawing.Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        End If
        ' Path builds a new GraphicsPath on every call, so this method owns the result and
        ' disposes it after filling and outlining.
        shapePath = Me.Path
        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            ' Fill comes before the outline so the pen stroke lies on top. A brush or pen of
            ' Nothing skips that step, giving an outline-only or fill-only shape.
            g.FillPath(fillBrush, shapePath)
        End If
        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, shapePath)
        End If
        shapePath.Dispose()
        g.EndContainer(segmentContainer)
    End Sub
    ''' <summary>
    ''' Traces a lipped channel as one closed figure, clockwise on screen, with X and Y as its
    ''' top-left corner: outer top flange, down the outer face of the top lip, across its end and up
    ''' its inner face, along the inner top flange, down the inner web, along the inner bottom
    ''' flange, up the bottom lip's inner face, across its end, down its outer face, then along the
    ''' outer bottom flange and up the outer web. Each straight segment starts where the previous
    ''' arc ends.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim shapePath As New System.Drawing.Drawing2D.GraphicsPath
        With shapePath
            Dim s0v As Single
            Dim s2h As Single
            Dim s2v As Single
            Dim s3h As Single
            Dim s3v As Single
            Dim w As Single
            Dim d As Single
            ' These are the straight runs between corner arcs. With width 100, depth 50, thickness
            ' 2, lip 15, outer radius 4 and inner radius 2: w = 92 and d = 42 are the outer flange
            ' and web runs, and s2h = s3h = 92 and s2v = 42 are the inner ones.
            w = m_flangeWidth_mm - (m_arcRadiusOuter_mm * 2.0F)
            s2h = m_flangeWidth_mm - (m_arcRadiusInner_mm * 2.0F) - (m_thickness_mm * 2.0F)
            s3h = m_flangeWidth_mm - (m_arcRadiusInner_mm * 2.0F) - (m_thickness_mm * 2.0F)
            d = m_sectionDepth_mm - (m_arcRadiusOuter_mm * 2.0F)
            s2v = m_sectionDepth_mm - (m_arcRadiusInner_mm * 2.0F) - (m_thickness_mm * 2.0F)
            s3v = m_lipHeight_mm - m_arcRadiusOuter_mm
            ' With the example above, s3v = 15 − 4 = 11 and s0v = 15 − 2 − 2 = 11. Both lip faces
            ' end at lip height from the flange edge: the outer face starts after the outer
            ' radius, the inner face after the inner radius plus the thickness.
            s0v = m_lipHeight_mm - m_arcRadiusInner_mm - m_thickness_mm
            'outer arc rect
            Dim [or] As New System.Drawing.RectangleF(X, Y, m_arcRadiusOuter_mm * 2.0F, m_arcRadiusOuter_mm * 2.0F)
            'seg 0
            Dim s0Pt2 As New PointF(X + m_arcRadiusOuter_mm, Y)
            Dim s0Pt1 As New PointF(s0Pt2.X + w, s0Pt2.Y)
            'corner 0
            Dim c0 As New System.Drawing.RectangleF(s0Pt1.X - m_arcRadiusOuter_mm, Y, m_arcRadiusOuter_mm * 2.0F, m_arcRadiusOuter_mm * 2.0F)
            'seg 1
            Dim s1Pt2 As New PointF(X + m_flangeWidth_mm, Y + m_arcRadiusOuter_mm)
            ' The outer face of the top lip runs down from the end of corner 0 to lip height, from
            ' Y+4 to Y+15 in the example.
            Dim s1Pt1 As New PointF(s1Pt2.X, s1Pt2.Y + s3v)
            'seg 2
            Dim s2Pt6 As New PointF(s1Pt1.X, s1Pt1.Y)
            ' The lip end steps left by the thickness, from X+100 to X+98 in the example.
            Dim s2Pt5 As New PointF(s2Pt6.X - m_thickness_mm, s2Pt6.Y)
            'seg 3
            Dim s2Pt4 As New PointF(s2Pt5.X, s2Pt5.Y)
            ' The inner lip face rises s0v to (X+98, Y+4). Corner 3's rectangle is placed so its
            ' right-middle point is that spot: (X+94, Y+2), size 4. A −90 sweep from 0° then
            ' reaches its top at (X+96, Y+2).
            Dim s2Pt3 As New PointF(s2Pt4.X, s2Pt4.Y - s0v)
            'corner 3
            Dim c3 As New RectangleF(s2Pt3.X - m_arcRadiusInner_mm * 2.0F, s2Pt3.Y - m_arcRadiusInner_mm, m_arcRadiusInner_mm * 2.0F, m_arcRadiusInner_mm * 2.0F)
            'seg 4
            Dim s2Pt2 As New PointF(s2Pt3.X - m_arcRadiusInner_mm, s2Pt3.Y - m_arcRadiusInner_mm)
            ' The inner top flange runs left s2h from the top of corner 3 along Y + thickness,
            ' reaching (X+4, Y+2), where corner 4 begins.
            Dim s2Pt1 As New PointF(s2Pt2.X - s2h, Y + m_thickness_mm)
            'corner 4
            Dim c4 As New System.Drawing.RectangleF(X + m_thickness_mm, Y + m_thickness_mm, m_arcRadiusInner_mm * 2.0F, m_arcRadiusInner_mm * 2.0F)
            'seg 5
            Dim s4Pt2 As New PointF(X + m_thickness_mm, Y + m_thickness_mm + m_arcRadiusInner_mm)
            ' The inner web runs down s2v from below corner 4, from (X+2, Y+4) to (X+2, Y+46) in
            ' the example.
            Dim s4Pt1 As New PointF(s4Pt2.X, s4Pt2.Y + s2v)
            'corner 5
            Dim c5 As New RectangleF(s4Pt1.X, s4Pt1.Y - m_arcRadiusInner_mm, m_arcRadiusInner_mm * 2.0F, m_arcRadiusInner_mm * 2.0F)
            'seg 6
            Dim s6Pt2 As New PointF(X + m_thickness_mm + m_arcRadiusInner_mm, Y + m_sectionDepth_mm - m_thickness_mm)
            ' The inner bottom flange lies at Y + depth − thickness, from (X+4, Y+48) to (X+96,
            ' Y+48).
            Dim s6Pt1 As New PointF(s6Pt2.X + s3h, s6Pt2.Y)
            'corner 6
            Dim c6 As New RectangleF(X + m_flangeWidth_mm - m_thickness_mm - m_arcRadiusInner_mm * 2.0F, Y + m_sectionDepth_mm - m_thickness_mm - m_arcRadiusInner_mm * 2.0F, m_arcRadiusInner_mm * 2.0F, m_arcRadiusInner_mm * 2.0F)
            'seg 7
            Dim s6Pt4 As New PointF(X + m_flangeWidth_mm - m_thickness_mm, Y + m_sectionDepth_mm - m_arcRadiusInner_mm - m_thickness_mm)
            ' The inner face of the bottom lip rises s0v from the end of corner 6 to lip height
            ' above the bottom edge, Y+35 in the example.
            Dim s6Pt3 As New PointF(s6Pt4.X, s6Pt4.Y - s0v)
            'seg 8
            Dim s8Pt1 As New PointF(s6Pt3.X, s6Pt3.Y)
            Dim s8Pt2 As New PointF(s8Pt1.X + m_thickness_mm, s6Pt3.Y)
            'seg 9
            Dim s7Pt1 As New PointF(s8Pt2.X, s8Pt2.Y)
            ' The outer face of the bottom lip descends s3v to where corner 9 starts, mirroring
            ' seg 1.
            Dim s7Pt2 As New PointF(s7Pt1.X, s7Pt1.Y + s3v)
            'corner 9
            Dim c9 As New System.Drawing.RectangleF(X + m_flangeWidth_mm - m_arcRadiusOuter_mm * 2.0F, Y + m_sectionDepth_mm - m_arcRadiusOuter_mm * 2.0F, m_arcRadiusOuter_mm * 2.0F, m_arcRadiusOuter_mm * 2.0F)
            'seg 10
            Dim s10Pt1 As New PointF(X + m_flangeWidth_mm - m_arcRadiusOuter_mm, Y + m_sectionDepth_mm)
            ' The outer bottom flange runs right to left along Y + depth.
            Dim s10Pt2 As New PointF(s10Pt1.X - w, s10Pt1.Y)
            'corner 10
            Dim c10 As New RectangleF(X, Y + m_sectionDepth_mm - m_arcRadiusOuter_mm * 2.0F, m_arcRadiusOuter_mm * 2.0F, m_arcRadiusOuter_mm * 2.0F)
            'seg 11
            Dim s11Pt1 As New PointF(X, Y + m_sectionDepth_mm - m_arcRadiusOuter_mm)
            ' The outer web climbs d back up to the start of the first arc, so CloseFigure only
            ' joins two coincident points.
            Dim s11Pt2 As New PointF(s11Pt1.X, s11Pt1.Y - d)
            .StartFigure()
            ' Arc angles use GDI+ screen convention with y pointing down: 0° is the rectangle's
            ' right-middle, 90° its bottom. The inside corners use negative sweeps because the
            ' outline turns the other way there.
            .AddArc([or], -180.0F, 90.0F)
            'seg 0
            .AddLine(s0Pt2, s0Pt1)
            'corner 0
            .AddArc(c0, -90.0F, 90.0F)
            'seg 1
            .AddLine(s1Pt2, s1Pt1)
            'seg 2
            .AddLine(s2Pt6, s2Pt5)
            'seg 3
            .AddLine(s2Pt4, s2Pt3)
            'corner 3
            .AddArc(c3, 0.0F, -90.0F)
            'seg 4
            .AddLine(s2Pt2, s2Pt1)
            'corner 4
            .AddArc(c4, -90.0F, -90.0F)
            'seg 5
            .AddLine(s4Pt2, s4Pt1)
            'corner 5
            .AddArc(c5, -180.0F, -90.0F)
            'seg 6
            .AddLine(s6Pt2, s6Pt1)
            'corner 6
            .AddArc(c6, 90.0F, -90.0F)
            'seg 7
            .AddLine(s6Pt4, s6Pt3)
            'seg 8
            .AddLine(s8Pt1, s8Pt2)
            'seg 9
            .AddLine(s7Pt1, s7Pt2)
            'corner 9
            .AddArc(c9, 0.0F, 90.0F)
            'seg 10
            .AddLine(s10Pt1, s10Pt2)
            'corner 10
            .AddArc(c10, 90.0F, 90.0F)
            'seg 11
            .AddLine(s11Pt1, s11Pt2)
            .CloseFigure()
        End With
        ' The caller owns the returned path and must dispose it, as Draw does.
        Return shapePath
    End Function
End Class
