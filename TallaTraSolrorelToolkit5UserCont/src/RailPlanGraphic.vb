' Draws a rail in plan as a plain rectangle: its length is the distance Line2DF.LengthF gives
' between the start and end coordinates, and its height is the section depth. Setting either end
' point recomputes Rotation from the two points with Line2DF.AngleF, so the rectangle follows the
' start-to-end line. Constructors that take a rotation assign it after the points, replacing that
' angle. Path builds the unrotated rectangle with its bottom edge on m_position.Y. Draw rotates it
' about m_position inside a graphics container, fills and then outlines it, and restores g's
' state.
Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Toolkit5.Links.Fastrak
Public Class RailPlanGraphic
    Inherits MultibeamGraphic
    Public Sub New()
        MyBase.new()
    End Sub
    ''' <summary>
    ''' StartCoordinates_mm is set first, so its setter measures an angle against whatever end point
    ''' is already held. The EndCoordinates_mm setter then recomputes it, leaving Rotation aligned
    ''' with the final pair.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm
    End Sub
    ''' <summary>
    ''' Depth and flange width go through their properties and the rest go straight into fields.
    ''' Path reads only the section depth and the start-to-end length.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single)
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
    End Sub
    ''' <summary>
    ''' The explicit rotation is assigned after both coordinate setters, so it replaces the angle
    ''' they derived.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single, ByVal rotation As Single)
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
    End Sub
    Public Overrides Property StartCoordinates_mm() As TallaTra.Drawing.Point3DR
        Get
            Return MyBase.StartCoordinates_mm
        End Get
        Set(ByVal value As TallaTra.Drawing.Point3DR)
            ' The base setter stores the value first, so the angle below is measured with the new
            ' point; moving either end turns the rail.
            MyBase.StartCoordinates_mm = value
            'calc rotation from start / end control points
            Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        End Set
    End Property
    Public Overrides Property EndCoordinates_mm() As TallaTra.Drawing.Point3DR
        Get
            Return MyBase.EndCoordinates_mm
        End Get
        Set(ByVal value As TallaTra.Drawing.Point3DR)
            MyBase.EndCoordinates_mm = value
            'calc rotation from start / end control points
            Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        End Set
    End Property
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim identContainer As System.Drawing.Drawing2D.GraphicsContainer
        identContainer = g.BeginContainer
        ' Rotations that are whole multiples of 90 (0, 90, 180, −90 and so on) keep the
        ' rectangle's edges axis-aligned, so anti-aliasing is turned off for sharp edges. Any
        ' other angle uses HighQuality.
        If m_rotation Mod 90.0F = 0.0F Then
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
        Else
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        End If
        Dim shapePath As System.Drawing.Drawing2D.GraphicsPath
        Dim matrix As System.Drawing.Drawing2D.Matrix = g.Transform
        If Not m_rotation = 0.0F Then
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), System.Drawing.Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        End If
        ' Path returns a new path on each call; it is disposed after the container has restored g.
        shapePath = Me.Path
        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, shapePath)
        End If
        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, shapePath)
        End If
        g.EndContainer(identContainer)
        shapePath.Dispose()
    End Sub
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim shapePath As New System.Drawing.Drawing2D.GraphicsPath
        Dim length As Single = Line2DF.LengthF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        Dim body As New System.Drawing.RectangleF(m_position.X, m_position.Y, length, m_sectionDepth_mm)
        With shapePath
            .StartFigure()
            .AddRectangle(body)
            .CloseFigure()
            Dim matrix As New System.Drawing.Drawing2D.Matrix
            ' Shifting up by the full height puts the rectangle's bottom edge on m_position.Y, so
            ' the rail lies on one side of the pivot Draw rotates about. For example, position
            ' (10, 20) and depth 40 give y from −20 to 20.
            matrix.Translate(0.0F, -body.Height)
            .Transform(matrix)
        End With
        Return shapePath
    End Function
End Class
