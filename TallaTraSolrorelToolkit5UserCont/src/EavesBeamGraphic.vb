' Holds an eaves beam's section dimensions in millimetres and its plan end points, as a base for
' concrete beam graphics derived from ShapeGraphic. Most properties simply store their value, but
' a few keep the inherited drawing state in step. Section depth and bottom flange width feed the
' shape size, and the end points feed the position and rotation. Derived classes read the
' protected fields directly when they build their outlines.
Imports System.Drawing.Drawing2D

Imports TallaTra.Drawing

Public MustInherit Class EavesBeamGraphic : Inherits ShapeGraphic


#Region " Declarations "
''' <summary>
''' These fields are protected so derived classes can assign them without going through the setters.
''' Doing so skips the m_size, m_position and rotation updates that the setters make.
''' </summary>
Protected m_sectionDepth_mm As Single
Protected m_thickness_mm As Single
Protected m_topFlangeWidth_mm As Single
Protected m_topFlangeLipHeight_mm As Single
Protected m_bottomFlangeWidth_mm As Single
Protected m_bottomFlangeLipHeight_mm As Single
Protected m_webHeight_mm As Single
Protected m_webCentre_mm As Single
Protected m_bottomOuterWebHeight_mm As Single
Protected m_arcRadiusOuter_mm As Single
Protected m_arcRadiusInner_mm As Single
Protected m_flangeAngle_degrees As Single
Protected m_webIndent_mm As Single
Protected m_topOuterWebHeight_mm As Single
Protected m_webIndentHeight_mm As Single
Protected m_startCoordinates_mm As Point3DR
Protected m_endCoordinates_mm As Point3DR
#End Region

#Region " Properties "
Public Property SectionDepth_mm() As Single
	Get
		Return m_sectionDepth_mm
	End Get
	Set(ByVal Value As Single)
		m_sectionDepth_mm = Value
		' The size height follows the depth rounded by CInt, which rounds halves to even: 152.5
		' gives 152 and 153.5 gives 154.
		m_size.Height = CInt(m_sectionDepth_mm)
	End Set
End Property

Public Property Thickness_mm() As Single
	Get
		Return m_thickness_mm
	End Get
	Set(ByVal Value As Single)
		m_thickness_mm = Value
	End Set
End Property

Public Property TopFlangeWidth_mm() As Single
	Get
		Return m_topFlangeWidth_mm
	End Get
	Set(ByVal Value As Single)
		m_topFlangeWidth_mm = Value
	End Set
End Property

Public Property TopFlangeLipHeight_mm() As Single
	Get
		Return m_topFlangeLipHeight_mm
	End Get
	Set(ByVal Value As Single)
		m_topFlangeLipHeight_mm = Value
	End Set
End Property

Public Property BottomFlangeWidth_mm() As Single
	Get
		Return m_bottomFlangeWidth_mm
	End Get
	Set(ByVal Value As Single)
		m_bottomFlangeWidth_mm = Value
		' Only the bottom flange width sets the shape width; the top flange width does not change
		' m_size.
		m_size.Width = CInt(m_bottomFlangeWidth_mm)
	End Set
End Property

Public Property BottomFlangeLipHeight_mm() As Single
	Get
		Return m_bottomFlangeLipHeight_mm
	End Get
	Set(ByVal Value As Single)
		m_bottomFlangeLipHeight_mm = Value
	End Set
End Property

Public Property WebHeight_mm() As Single
	Get
		Return m_webHeight_mm
	End Get
	Set(ByVal Value As Single)
		m_webHeight_mm = Value
	End Set
End Property

Public Property WebCentre_mm() As Single
	Get
		Return m_webCentre_mm
	End Get
	Set(ByVal Value As Single)
		m_webCentre_mm = Value
	End Set
End Property

Public Property BottomOuterWebHeight_mm() As Single
	Get
		Return m_bottomOuterWebHeight_mm
	End Get
	Set(ByVal Value As Single)
		m_bottomOuterWebHeight_mm = Value
	End Set
End Property

Public Property ArcRadiusOuter_mm() As Single
	Get
		Return m_arcRadiusOuter_mm
	End Get
	Set(ByVal Value As Single)
		m_arcRadiusOuter_mm = Value
	End Set
End Property

Public Property ArcRadiusInner_mm() As Single
	Get
		Return m_arcRadiusInner_mm
	End Get
	Set(ByVal Value As Single)
		m_arcRadiusInner_mm = Value
	End Set
End Property

Public Property FlangeAngle_degrees() As Single
	Get
		Return m_flangeAngle_degrees
	End Get
	Set(ByVal Value As Single)
		m_flangeAngle_degrees = Value
	End Set
End Property

Public Property WebIndent_mm() As Single
	Get
		Return m_webIndent_mm
	End Get
	Set(ByVal Value As Single)
		m_webIndent_mm = Value
	End Set
End Property

Public Property TopOuterWebHeight_mm() As Single
	Get
		Return m_topOuterWebHeight_mm
	End Get
	Set(ByVal Value As Single)
		m_topOuterWebHeight_mm = Value
	End Set
End Property

Public Property WebIndentHeight_mm() As Single
	Get
		Return m_webIndentHeight_mm
	End Get
	Set(ByVal Value As Single)
		m_webIndentHeight_mm = Value
	End Set
End Property

Public Property StartCoordinates_mm() As Point3DR
	Get
		Return m_startCoordinates_mm
	End Get
	Set(ByVal Value As Point3DR)
		m_startCoordinates_mm = Value
		' The position takes the start X and Y rounded to whole units, and Z is dropped. The
		' rotation is then recomputed from both end points. When start is set before end, as the
		' constructors do, the angle is recomputed again when end arrives, so the final value
		' reflects both points.
		m_position = New Point(CInt(m_startCoordinates_mm.X), CInt(m_startCoordinates_mm.Y))
		Me.Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
	End Set
End Property

Public Property EndCoordinates_mm() As Point3DR
	Get
		Return m_endCoordinates_mm
	End Get
	Set(ByVal Value As Point3DR)
		m_endCoordinates_mm = Value
		' Setting the end point does not move the position; it only recomputes the rotation from
		' start to end.
		Me.Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
	End Set
End Property
#End Region

End Class
