' Draws a universal beam in its rotated plan position. The face is a four-sided figure with
' horizontal top and bottom edges: its length is the start-to-end distance less the two connection
' cutbacks, and its ends are slanted by tan(rotation). Two extra line figures run parallel to
' those edges, offset inward by the flange thickness plus root radius. Path builds this shape
' unrotated and centred vertically on m_position.Y. Draw and ObjectBounds both rotate it about
' m_position: Draw through the Graphics transform inside a container, ObjectBounds by transforming
' the path itself to measure it.
Imports TallaTra.Drawing
Public Class UniversalBeamAcrossGraphic
    Inherits UniversalBeamGraphic
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm
    End Sub
    ''' <summary>
    ''' Dimensions other than depth and width go straight into fields. Cutbacks and angles are
    ''' Doubles; Path narrows the cutbacks to Single after scaling them.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal startConnectionCutback_mm As Double, ByVal endConnectionCutback_mm As Double, ByVal startConnectionAngle_degrees As Double, ByVal endConnectionAngle_degrees As Double)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me._startConnectionCutback_mm = startConnectionCutback_mm
        Me._endConnectionCutback_mm = endConnectionCutback_mm
        Me._startConnectionAngle_degrees = startConnectionAngle_degrees
        Me._endConnectionAngle_degrees = endConnectionAngle_degrees
    End Sub
    ''' <summary>
    ''' Rotation is assigned after both coordinates, so it is the last value written.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal startConnectionCutback_mm As Double, ByVal endConnectionCutback_mm As Double, ByVal startConnectionAngle_degrees As Double, ByVal endConnectionAngle_degrees As Double, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me._startConnectionCutback_mm = startConnectionCutback_mm
        Me._endConnectionCutback_mm = endConnectionCutback_mm
        Me._startConnectionAngle_degrees = startConnectionAngle_degrees
        Me._endConnectionAngle_degrees = endConnectionAngle_degrees
    End Sub
    ''' <summary>
    ''' Returns the bounds of the graphic object in world coordinates
    ''' </summary>
    Public Function ObjectBounds() As System.Drawing.RectangleF
        ' A fresh matrix is used rather than any Graphics transform, so the bounds are those of
        ' the path rotated about m_position in the graphic's own coordinates. At zero rotation
        ' they are the unrotated path's bounds.
        Dim shapePath As System.Drawing.Drawing2D.GraphicsPath = Me.Path
        Dim matrix As New System.Drawing.Drawing2D.Matrix
        If Not m_rotation = 0.0F Then
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), System.Drawing.Drawing2D.MatrixOrder.Append)
            shapePath.Transform(matrix)
        End If
        Dim bounds As System.Drawing.RectangleF = shapePath.GetBounds
        matrix.Dispose()
        shapePath.Dispose()
        Return bounds
    End Function
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim beamContainer As System.Drawing.Drawing2D.GraphicsContainer
        beamContainer = g.BeginContainer
        ' This uses the same test as the rail graphic: at multiples of 90 degrees the straight
        ' edges stay axis-aligned and smoothing is off.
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
        shapePath = Me.Path
        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, shapePath)
        End If
        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, shapePath)
        End If
        g.EndContainer(beamContainer)
        shapePath.Dispose()
    End Sub
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim shapePath As New System.Drawing.Drawing2D.GraphicsPath
        Dim length As Single = Line2DF.LengthF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        ' The body rectangle spans the start-to-end length and the section depth from m_position
        ' before cutbacks, shear and centring are applied.
        Dim body As New System.Drawing.RectangleF(m_position.X, m_position.Y, length, m_sectionDepth_mm)
        With shapePath
            Dim rotation_degrees As Double
            Dim rotation_radians As Double
            Dim flangeOffset As Single
            Dim ptStartFace0 As System.Drawing.PointF
            Dim ptStartFace1 As System.Drawing.PointF
            Dim startX As Single
            Dim startCutback As Single
            Dim endCutback As Single
            Dim dy As Single
            Dim tan As Double
            Dim faceLength As Single
            Dim beamHeight_mm As Single
            Dim ptEndFlangeInner0 As System.Drawing.PointF
            Dim ptEndFlangeInner1 As System.Drawing.PointF
            Dim pts0 As System.Drawing.PointF()
            .StartFigure()
            startCutback = CSng(Me._startConnectionCutback_mm)
            endCutback = CSng(Me._endConnectionCutback_mm)
            rotation_degrees = Me.m_rotation
            rotation_radians = DEGREE_TO_RADIANS_CONVERSION_FACTOR * rotation_degrees
            beamHeight_mm = body.Height
            ' dy is half the sideways shear across the depth: the top edge moves left by dy and
            ' the bottom edge right by dy, so each end slants at the rotation angle from vertical.
            ' For example, depth 200 at 10° gives 200 × 0.1763 = 35.27, so dy ≈ 17.63.
            tan = beamHeight_mm * System.Math.Tan(rotation_radians)
            dy = CSng(tan / 2.0)
            ' Cutbacks are divided by cos(rotation) and made positive, so they lengthen as the
            ' beam turns: 10 mm at 60° becomes 20 mm. The value grows without limit as rotation
            ' nears ±90°.
            startCutback = System.Math.Abs(CSng((Me._startConnectionCutback_mm / Math.Cos(rotation_radians))))
            endCutback = System.Math.Abs(CSng((Me._endConnectionCutback_mm / Math.Cos(rotation_radians))))
            startX = body.X + startCutback
            ' faceLength is what remains of the length after both cutbacks. If the cutbacks exceed
            ' the length, it goes negative and the face is drawn reversed.
            faceLength = body.Width - (startCutback + endCutback)
            ptStartFace0 = New System.Drawing.PointF(startX - dy, body.Y)
            ptStartFace1 = New System.Drawing.PointF((startX - dy) + faceLength, body.Y)
            ptEndFlangeInner0 = New System.Drawing.PointF(startX + dy, body.Y + body.Height)
            ptEndFlangeInner1 = New System.Drawing.PointF((startX + dy) + faceLength, body.Y + body.Height)
            ' Corners go bottom-left, bottom-right, top-right, top-left, giving a parallelogram
            ' whose top and bottom edges are both faceLength long.
            pts0 = New System.Drawing.PointF() {ptEndFlangeInner0, ptEndFlangeInner1, ptStartFace1, ptStartFace0}
            .AddPolygon(pts0)
            .CloseFigure()
            ' flangeOffset is the sideways shift of the slanted end over a drop of flange
            ' thickness plus root radius, so the lines below start and end on those slanted ends.
            ' For example, 10 + 12 at 10° gives about 3.88.
            tan = Me.m_flangeThickness_mm + Me.m_rootRadius_mm
            tan = tan * System.Math.Tan(rotation_radians)
            flangeOffset = CSng(tan)
            .StartFigure()
            ' This line sits inside the bottom edge, raised by flange thickness plus root radius
            ' and shifted left by flangeOffset. Each line is its own figure, so closing it only
            ' draws back over itself.
            .AddLine(ptEndFlangeInner0.X - flangeOffset, ptEndFlangeInner0.Y - (Me.m_flangeThickness_mm + Me.m_rootRadius_mm), ptEndFlangeInner1.X - flangeOffset, ptEndFlangeInner1.Y - (Me.m_flangeThickness_mm + Me.m_rootRadius_mm))
            .CloseFigure()
            .StartFigure()
            ' The matching line sits inside the top edge, lowered by the same amount and shifted
            ' right by flangeOffset.
            .AddLine(ptStartFace0.X + flangeOffset, ptStartFace0.Y + (Me.m_flangeThickness_mm + Me.m_rootRadius_mm), ptStartFace1.X + flangeOffset, ptStartFace1.Y + (Me.m_flangeThickness_mm + Me.m_rootRadius_mm))
            .CloseFigure()
            Dim matrix2 As New System.Drawing.Drawing2D.Matrix
            ' Shifting up by half the depth centres the beam vertically on m_position.Y, so
            ' rotation pivots on a point of its centre line. Depth 200 spans Y−100 to Y+100.
            matrix2.Translate(0.0F, -(body.Height / 2.0F))
            .Transform(matrix2)
        End With
        Return shapePath
    End Function
End Class
