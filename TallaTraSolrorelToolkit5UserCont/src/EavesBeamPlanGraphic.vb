' Draws an eaves beam in plan view as a rectangle that runs from the start point along the beam's
' length, one top flange wide, rotated to the stored rotation. The constructors chain so the end
' points are set first, through the base setters that derive position and rotation, and the
' section dimensions afterwards. Path builds the outline, and Draw fills and strokes it under the
' rotation.
Imports System.Drawing.Drawing2D

Imports TallaTra.Drawing

Partial Public Class EavesBeamPlanGraphic : Inherits EavesBeamGraphic


#Region " Constructor "
Public Sub New()
	MyBase.New()

End Sub

''' <summary>
''' Start is assigned before end so that the rotation computed when EndCoordinates_mm is set uses
''' both real points.
''' </summary>
Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
	Me.new()

	Me.StartCoordinates_mm = startCoordinates_mm
	Me.EndCoordinates_mm = endCoordinates_mm

End Sub

Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal thickness_mm As Single, ByVal topFlangeWidth_mm As Single, ByVal topFlangeLipHeight_mm As Single, ByVal bottomFlangeWidth_mm As Single, ByVal bottomFlangeLipHeight_mm As Single, ByVal webHeight_mm As Single, ByVal webCentre_mm As Single, ByVal bottomOuterWebHeight_mm As Single, ByVal arcRadiusOuter_mm As Single, ByVal arcRadiusInner_mm As Single, ByVal flangeAngle_degrees As Single, ByVal webIndent_mm As Single, ByVal topOuterWebHeight_mm As Single, ByVal webIndentHeight_mm As Single)
	Me.new(startCoordinates_mm, endCoordinates_mm)

	Me.SectionDepth_mm = sectionDepth_mm
	' Depth and bottom flange width go through their properties so the shape size is updated; the
	' remaining dimensions are stored straight into the fields.
	m_thickness_mm = thickness_mm
	m_topFlangeWidth_mm = topFlangeWidth_mm
	m_topFlangeLipHeight_mm = topFlangeLipHeight_mm
	Me.BottomFlangeWidth_mm = bottomFlangeWidth_mm
	m_bottomFlangeLipHeight_mm = bottomFlangeLipHeight_mm
	m_webHeight_mm = webHeight_mm
	m_webCentre_mm = webCentre_mm
	m_bottomOuterWebHeight_mm = bottomOuterWebHeight_mm
	m_arcRadiusOuter_mm = arcRadiusOuter_mm
	m_arcRadiusInner_mm = arcRadiusInner_mm
	m_flangeAngle_degrees = flangeAngle_degrees
	m_webIndent_mm = webIndent_mm
	m_topOuterWebHeight_mm = topOuterWebHeight_mm
	m_webIndentHeight_mm = webIndentHeight_mm

End Sub

   Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
       Me.new(startCoordinates_mm, endCoordinates_mm)

       ' This is assigned after the chained constructor, so the explicit rotation replaces the
       ' angle derived from the end points.
       Me.Rotation = rotation

End Sub

   Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal thickness_mm As Single, ByVal topFlangeWidth_mm As Single, ByVal topFlangeLipHeight_mm As Single, ByVal bottomFlangeWidth_mm As Single, ByVal bottomFlangeLipHeight_mm As Single, ByVal webHeight_mm As Single, ByVal webCentre_mm As Single, ByVal bottomOuterWebHeight_mm As Single, ByVal arcRadiusOuter_mm As Single, ByVal arcRadiusInner_mm As Single, ByVal flangeAngle_degrees As Single, ByVal webIndent_mm As Single, ByVal topOuterWebHeight_mm As Single, ByVal webIndentHeight_mm As Single, ByVal rotation As Single)
       Me.new(startCoordinates_mm, endCoordinates_mm, rotation)

       Me.SectionDepth_mm = sectionDepth_mm
       m_thickness_mm = thickness_mm
       m_topFlangeWidth_mm = topFlangeWidth_mm
       m_topFlangeLipHeight_mm = topFlangeLipHeight_mm
       Me.BottomFlangeWidth_mm = bottomFlangeWidth_mm
       m_bottomFlangeLipHeight_mm = bottomFlangeLipHeight_mm
       m_webHeight_mm = webHeight_mm
       m_webCentre_mm = webCentre_mm
       m_bottomOuterWebHeight_mm = bottomOuterWebHeight_mm
       m_arcRadiusOuter_mm = arcRadiusOuter_mm
       m_arcRadiusInner_mm = arcRadiusInner_mm
       m_flangeAngle_degrees = flangeAngle_degrees
       m_webIndent_mm = webIndent_mm
       m_topOuterWebHeight_mm = topOuterWebHeight_mm
       m_webIndentHeight_mm = webIndentHeight_mm

   End Sub
#End Region

#Region " Methods "
Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
	Dim gc As Drawing2D.GraphicsContainer = g.BeginContainer

	' Anti-aliasing is turned off when the rotation is a multiple of 90 degrees, including 0, 180
	' and -90; any other angle gets smoothed edges.
	If (m_rotation Mod 90.0F) = 0 Then
		g.SmoothingMode = SmoothingMode.None
	Else
		g.SmoothingMode = SmoothingMode.AntiAlias
	End If

	Dim m As Drawing2D.Matrix = g.Transform
	If m_rotation <> 0.0F Then
		' The rotation about the beam's start position is appended, so it turns the rectangle
		' after any transform the caller has already set. EndContainer then restores the caller's
		' transform and smoothing mode.
		m.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), Drawing2D.MatrixOrder.Append)
		g.Transform = m
	End If

	Dim path As Drawing2D.GraphicsPath
	path = Me.Path

	Dim brush As Brush
	brush = CurrentFillBrush

	If Not brush Is Nothing Then
		g.FillPath(brush, path)
	End If

	Dim pen As Pen
	pen = CurrentDrawPen

	If Not pen Is Nothing Then
		g.DrawPath(pen, path)
	End If

	' Path returns a new GraphicsPath on each call, so Draw disposes it once it has been filled
	' and drawn.
	path.Dispose()
	g.EndContainer(gc)
End Sub

Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
	Dim gp As New System.Drawing.Drawing2D.GraphicsPath()
       ' The length is measured between the start and end points taken as 2D points, so a
       ' difference in Z does not lengthen the drawn beam.
       Dim length As Single = TallaTra.Drawing.Line2DF.LengthF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
	Dim boundingRectangle As New System.Drawing.RectangleF(m_position.X, m_position.Y, length, m_topFlangeWidth_mm)

	With gp
		' Build path
		.StartFigure()
		.AddRectangle(boundingRectangle)
		.CloseFigure()

		Dim mx As New Drawing2D.Matrix()
		' Shifting up by the rectangle height places the beam above its start point. With position
		' (100,200), length 3000 and top flange 60, the rectangle spans (100,140) to (3100,200),
		' and Draw then rotates it about (100,200).
		mx.Translate(0.0F, -boundingRectangle.Height)
		.Transform(mx)
	End With

	Return gp
End Function
#End Region

End Class
