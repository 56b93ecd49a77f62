Imports TallaTra.Drawing
''' <summary>
''' Cross-section of a universal beam, drawn at its position without offset.
''' </summary>
Public Class UniversalBeamElevationGraphic
    Inherits UniversalBeamGraphic
    Public Sub New()
        MyBase.new()
    End Sub
    ''' <summary>
    ''' Start then end go through their properties, so whatever those setters do runs in that order,
    ''' start first.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm
    End Sub
    ''' <summary>
    ''' Depth and width pass through their properties so any work in their setters runs; flange
    ''' thickness, web thickness and root radius are written straight to the fields.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
    End Sub
    ''' <summary>
    ''' Rotation is set after both points, so it wins over any angle the point setters may set.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub
    ''' <summary>
    ''' This chains through the rotation constructor, so the order is points, then rotation, then
    ''' the section dimensions.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
    End Sub
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim identContainer As System.Drawing.Drawing2D.GraphicsContainer
        identContainer = g.BeginContainer
        ' Smoothing stays on at every angle, since the fillet arcs are curved even when the
        ' straight edges are square to the axes.
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        Dim shapePath As System.Drawing.Drawing2D.GraphicsPath
        Dim matrix As System.Drawing.Drawing2D.Matrix = g.Transform
        ' A zero angle leaves the caller's transform untouched. With Append the turn comes after
        ' the current transform, so the pivot is read in the coordinates that transform produces.
        If Not m_rotation = 0.0F Then
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), System.Drawing.Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        End If
        matrix.Dispose()
        shapePath = Me.Path
        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, shapePath)
        End If
        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, shapePath)
        End If
        ' Path builds a new path on each call, so Draw disposes it here; EndContainer then brings
        ' back the caller's transform and smoothing mode.
        shapePath.Dispose()
        g.EndContainer(identContainer)
    End Sub
    ''' <summary>
    ''' I-shaped outline with the flanges at top and bottom and the web upright, inside a box
    ''' FlangeWidth_mm wide and SectionDepth_mm deep whose top-left corner is (X, Y). With the
    ''' example values below, the web faces fall at X + 71 and X + 79.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim shapePath As New System.Drawing.Drawing2D.GraphicsPath
        With shapePath
            Dim p0 As PointF
            Dim p0210 As PointF
            Dim p1 As PointF
            Dim p1210 As PointF
            Dim p2 As PointF
            Dim p2210 As PointF
            Dim p3 As PointF
            Dim p3210 As PointF
            Dim p4 As PointF
            Dim p5 As PointF
            Dim p5210 As PointF
            Dim p6 As PointF
            Dim p6210 As PointF
            Dim p7 As PointF
            Dim p8 As PointF
            Dim p8210 As PointF
            Dim p9 As PointF
            Dim p9210 As PointF
            Dim p10 As PointF
            Dim p10210 As PointF
            Dim p11 As PointF
            Dim p11210 As PointF
            Dim p12 As PointF
            Dim p12210 As PointF
            Dim w As Single
            Dim d As Single
            ' w is each flange outstand left after half the web and the root radius; d is the
            ' straight web between the fillets. For example, flange 150, web 8, root 10, depth 300
            ' and flange thickness 12 give w = 61 and d = 256. Both must be zero or more.
            w = (m_flangeWidth_mm / 2.0F) - (m_webThickness_mm / 2.0F) - m_rootRadius_mm
            d = m_sectionDepth_mm - (m_flangeThickness_mm * 2.0F) - (m_rootRadius_mm * 2.0F)
            p0 = New PointF(X, Y)
            ' p1 and p11 are the same point; each line restarts where the last one ended, so these
            ' paired copies add no extra join.
            p1 = New PointF(X + m_flangeWidth_mm, Y)
            p11 = New PointF(p1.X, p1.Y)
            p11210 = New PointF(p11.X, p11.Y + m_flangeThickness_mm)
            p1210 = New PointF(p11210.X, p11210.Y)
            p2210 = New PointF(p1210.X - w, p1210.Y)
            ' Each fillet centre lies in the gap beside the web, one root radius from both the web
            ' face and the flange face. Here that is (p2210.X, Y + flange thickness + root
            ' radius).
            Dim outer0 As New System.Drawing.RectangleF(p2210.X - m_rootRadius_mm, p2210.Y, m_rootRadius_mm * 2.0F, m_rootRadius_mm * 2.0F)
            ' p9 is where the top-right fillet meets the right web face, at X + flange/2 + web/2;
            ' with the example and X = Y = 0 that is (79, 22).
            p9 = New PointF(p2210.X - m_rootRadius_mm, Y + m_flangeThickness_mm + m_rootRadius_mm)
            p9210 = New PointF(p9.X, p9.Y + d)
            Dim outer1 As New System.Drawing.RectangleF(p9210.X, p9210.Y - m_rootRadius_mm, m_rootRadius_mm * 2.0F, m_rootRadius_mm * 2.0F)
            ' p7 is where the lower-right fillet ends on the top face of the bottom flange, (89,
            ' 288) in the example.
            p7 = New PointF(X + m_flangeWidth_mm - w, Y + m_sectionDepth_mm - m_flangeThickness_mm)
            p6 = New PointF(X + m_flangeWidth_mm, Y + m_sectionDepth_mm - m_flangeThickness_mm)
            p6210 = New PointF(p6.X, p6.Y)
            p5210 = New PointF(p6210.X, p6210.Y + m_flangeThickness_mm)
            p5 = New PointF(p5210.X, p5210.Y)
            ' The bottom edge runs right to left, back to the left side of the box.
            p3 = New PointF(p5.X - m_flangeWidth_mm, p5.Y)
            p2 = New PointF(p3.X, p3.Y)
            p4 = New PointF(p3.X, p3.Y - m_flangeThickness_mm)
            p3210 = New PointF(p4.X, p4.Y)
            p10210 = New PointF(p3210.X + w, p3210.Y)
            Dim inner0 As New System.Drawing.RectangleF(p10210.X - m_rootRadius_mm, p10210.Y - (m_rootRadius_mm * 2.0F), m_rootRadius_mm * 2.0F, m_rootRadius_mm * 2.0F)
            ' p10 sits on the left web face at X + flange/2 - web/2, one root radius above the
            ' bottom flange; (71, 278) in the example.
            p10 = New PointF(X + w + m_rootRadius_mm, Y + m_sectionDepth_mm - m_flangeThickness_mm - m_rootRadius_mm)
            p0210 = New PointF(p10.X, p10.Y - d)
            ' inner1 mirrors outer0 across the web centre line, with its centre at (61, 22) in the
            ' example.
            Dim inner1 As New System.Drawing.RectangleF(p0210.X - (m_rootRadius_mm * 2.0F), Y + m_flangeThickness_mm, m_rootRadius_mm * 2.0F, m_rootRadius_mm * 2.0F)
            p8 = New PointF(X + w, Y + m_flangeThickness_mm)
            p8210 = New PointF(X, p8.Y)
            p12 = New PointF(p8210.X, p8210.Y)
            p12210 = New PointF(p12.X, p12.Y - m_flangeThickness_mm)
            ' Each add joins to the end of the one before, so this order is the outline order,
            ' clockwise from the top-left corner.
            .StartFigure()
            .AddLine(p0, p1)
            .AddLine(p11, p11210)
            .AddLine(p1210, p2210)
            ' Negative sweeps run anticlockwise on screen, turning from the flange underside onto
            ' the web face.
            .AddArc(outer0, -90.0F, -90.0F)
            .AddLine(p9, p9210)
            .AddArc(outer1, -180.0F, -90.0F)
            .AddLine(p7, p6)
            .AddLine(p6210, p5210)
            .AddLine(p5, p3)
            .AddLine(p2, p4)
            .AddLine(p3210, p10210)
            ' inner0 runs from its bottom point (61, 288) to its right point (71, 278), turning
            ' from the bottom flange onto the left web face.
            .AddArc(inner0, 90.0F, -90.0F)
            .AddLine(p10, p0210)
            ' inner1 runs from (71, 22) up to (61, 12), onto the underside of the top flange.
            .AddArc(inner1, 0.0F, -90.0F)
            .AddLine(p8, p8210)
            ' The left end of the top flange returns to p0, and CloseFigure seals the outline.
            .AddLine(p12, p12210)
            .CloseFigure()
        End With
        ' The caller owns the returned path and must dispose it, as Draw does.
        Return shapePath
    End Function
End Class
