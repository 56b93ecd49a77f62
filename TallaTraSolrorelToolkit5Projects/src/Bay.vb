' Models one roof bay of a building frame, running either along or across the building, and
' generates the structural members that sit in it: columns, rafters, hip rakers and jack rafters.
' Setting Parent caches the chain of owning objects from the Bays collection up to
' BuildingDimensions. The geometry members read frame and building values through those cached
' references, so the parent chain must be cached before anything else is used. One of the
' UpdateBaySupports overloads or one of the two hipped-roof methods then fills the BaySupports
' collection; the hipped methods also add the hip rakers they create to the matching
' across-the-building bays. The plan polygons, apex and eaves coordinates and purlin lookups read
' those members and the hip-line functions at the end, which map between plan X, plan Y and height
' on a hipped roof.
Imports TallaTra.Drawing

Public Class Bay

	'   Private Fields
	Private _bayNumber As Integer = 0
	''' <summary>
	''' Bay origin in millimetres, in the same absolute coordinates as the frame. Plan polygons,
	''' rafters and hip rakers are positioned from it, and the Y ranges of across bays are compared
	''' against it directly.
	''' </summary>
	Private _bayOrigin_mm As Point3DF
	''' <summary>
	''' Length of the bay in millimetres in its running direction: X for along bays, Y for across
	''' bays. Last-bay copies of columns and rafters are shifted by this amount.
	''' </summary>
	Private _baySize_mm As Single = 0
	''' <summary>
	''' Both collections are owned by this bay; their setters make this bay their parent.
	''' </summary>
	Private _baySupports As BaySupports
	Private _bayPurlins As BayPurlins

	''' <summary>
	''' Set by UpdateBaySupports and read by the apex and eaves Y properties, so on non-hipped roofs
	''' those properties need UpdateBaySupports to have run first.
	''' </summary>
	Private _alongLeftHandRafter As BaySupport
	Private _alongRightHandRafter As BaySupport
	''' <summary>
	''' The across rafters are only exposed through their properties; nothing else in this class
	''' reads or writes them.
	''' </summary>
	Private _acrossLeftHandRafter As BaySupport
	Private _acrossRightHandRafter As BaySupport

	''' <summary>
	''' _parent is the owning Bays collection, held as Object. The typed fields below cache its
	''' chain of ancestors, filled by UpdateParentDependentProperties so that geometry code does not
	''' walk the chain on every call.
	''' </summary>
	Private _parent As Object = Nothing
	Private _parentBays As Bays
	Private _parentBuildingBays As BuildingBays
	Private _parentFrame As BuildingDimensionsFrame
	Private _parentFrames As BuildingDimensionsFrames
	Private _parentBuildingDimensions As BuildingDimensions

	''' <summary>
	''' Copied from the parent Bays when the parent is cached. They are not recomputed if the flags
	''' of the parent change later.
	''' </summary>
	Private _isAlongTheBuildingBays As Boolean
	Private _isAcrossTheBuildingBays As Boolean

	''' <summary>
	''' Roof slopes cached from GetLeftSlope_degrees and GetRightSlope_degrees. They stay 0 until
	''' the whole parent chain up to BuildingDimensions exists.
	''' </summary>
	Private _leftSlope_degrees As Double
	Private _rightSlope_degrees As Double

	''' <summary>
	''' Kept out of XML serialization because it points back up the object graph. Assigning the same
	''' object again is ignored. New(parent) stores the field directly, so the cached ancestors only
	''' appear once UpdateParentDependentProperties is called or a different parent is assigned.
	''' </summary>
	<System.Xml.Serialization.XmlIgnore()> _
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal value As Object)
			If value Is _parent Then Return
			_parent = value
			UpdateParentDependentProperties()
		End Set
	End Property

	''' <summary>
	''' Walks the parent chain one level at a time and stops at the first missing link, leaving the
	''' deeper caches as they were. _parent is converted to Bays by an implicit cast, so a parent of
	''' another type throws here. The slopes are refreshed only when the chain reaches
	''' BuildingDimensions, because the slope functions read both the frame and the building.
	''' </summary>
	Public Sub UpdateParentDependentProperties()
		If _parent Is Nothing Then Return

		_parentBays = _parent
		_isAlongTheBuildingBays = _parentBays.IsAlongTheBuildingBays
		_isAcrossTheBuildingBays = _parentBays.IsAcrossTheBuildingBays

		If _parentBays.Parent Is Nothing Then Return
		_parentBuildingBays = _parentBays.Parent
		If _parentBuildingBays.Parent Is Nothing Then Return
		_parentFrame = _parentBuildingBays.Parent
		If _parentFrame.Parent Is Nothing Then Return
		_parentFrames = _parentFrame.Parent
		If _parentFrames.Parent Is Nothing Then Return
		_parentBuildingDimensions = _parentFrames.Parent
		_leftSlope_degrees = GetLeftSlope_degrees()
		_rightSlope_degrees = GetRightSlope_degrees()
	End Sub

	Public Property BayNumber() As Integer
		Get
			Return _bayNumber
		End Get
		Set(ByVal Value As Integer)
			_bayNumber = Value
		End Set
	End Property

	Public Property BayOrigin_mm() As Point3DF
		Get
			Return _bayOrigin_mm
		End Get
		Set(ByVal Value As Point3DF)
			_bayOrigin_mm = Value
		End Set
	End Property

	Public Property BaySize_mm() As Single
		Get
			Return _baySize_mm
		End Get
		Set(ByVal Value As Single)
			_baySize_mm = Value
		End Set
	End Property

	Public Property BaySupports() As BaySupports
		Get
			Return _baySupports
		End Get
		Set(ByVal Value As BaySupports)
			' The incoming collection is given this bay as its parent before it is stored; a
			' Nothing value fails on that assignment.
			Value.Parent = Me
			_baySupports = Value
		End Set
	End Property

	Public Property BayPurlins() As BayPurlins
		Get
			Return _bayPurlins
		End Get
		Set(ByVal Value As BayPurlins)
			Value.Parent = Me
			_bayPurlins = Value
		End Set
	End Property

	Public Property AlongLeftHandRafter() As BaySupport
		Get
			Return _alongLeftHandRafter
		End Get
		Set(ByVal Value As BaySupport)
			_alongLeftHandRafter = Value
		End Set
	End Property

	Public Property AlongRightHandRafter() As BaySupport
		Get
			Return _alongRightHandRafter
		End Get
		Set(ByVal Value As BaySupport)
			_alongRightHandRafter = Value
		End Set
	End Property

	Public Property AcrossLeftHandRafter() As BaySupport
		Get
			Return _acrossLeftHandRafter
		End Get
		Set(ByVal Value As BaySupport)
			_acrossLeftHandRafter = Value
		End Set
	End Property

	Public Property AcrossRightHandRafter() As BaySupport
		Get
			Return _acrossRightHandRafter
		End Get
		Set(ByVal Value As BaySupport)
			_acrossRightHandRafter = Value
		End Set
	End Property

	''' <summary>
	''' Found by searching the parent Bays collection, so the parent must already be cached.
	''' </summary>
	Public ReadOnly Property Index() As Integer
		Get
			Return _parentBays.IndexOf(Me)
		End Get
	End Property

	Public ReadOnly Property BayOrigin_m() As Point3DF
		Get
			' Example: an origin of (6000, 0, 4500) mm gives (6, 0, 4.5) m.
			Return New Point3DF(_bayOrigin_mm.X / 1000, _bayOrigin_mm.Y / 1000, _bayOrigin_mm.Z / 1000)
		End Get
	End Property

	Public ReadOnly Property RunningDimensionFormattedText() As String
		Get
			' Formats the millimetre sum to three decimals; no unit conversion is applied.
			Return RunningDimension.ToString("0.000")
		End Get
	End Property

	Public ReadOnly Property RunningDimension() As Single
		Get
			' Sums BaySize_mm over the first _bayNumber bays of the parent collection, so with
			' 1-based numbering the sum includes this bay. Example: bay sizes 6000, 7500 and 6000
			' with _bayNumber 2 give 13500.
			Dim accumulatedBayDimension As Single
			For index As Integer = 0 To _bayNumber - 1
				accumulatedBayDimension += _parentBays(index).BaySize_mm
			Next
			Return accumulatedBayDimension
		End Get
	End Property

	Public ReadOnly Property IsAlongTheBuildingBay() As Boolean
		Get
			Return _isAlongTheBuildingBays
		End Get
	End Property

	Public ReadOnly Property IsAcrossTheBuildingBay() As Boolean
		Get
			Return _isAcrossTheBuildingBays
		End Get
	End Property

	Public ReadOnly Property LeftSlope_degrees() As Double
		Get
			Return _leftSlope_degrees
		End Get
	End Property

	Private Function GetLeftSlope_degrees() As Double
		' Chooses the pitch for the left slope from the roof type of the frame. Every flat variant
		' and MonoPitched use the single building pitch, DuoPitched uses the face 3 pitch, and
		' Hipped uses the hipped pitch. Any other roof type falls out of the Select, and the
		' function returns 0.
		Select Case _parentFrame.RoofType
			Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.MonoPitched, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
				Return _parentBuildingDimensions.RoofPitch_degrees
			Case BuildingDimensions.RoofTypes.DuoPitched
				Return _parentBuildingDimensions.Face3RoofPitch_degrees
			Case BuildingDimensions.RoofTypes.Hipped
				Return _parentBuildingDimensions.HippedRoofPitch_degrees
		End Select
	End Function

	Public ReadOnly Property RightSlope_degrees() As Double
		Get
			Return _rightSlope_degrees
		End Get
	End Property

	Private Function GetRightSlope_degrees() As Double
		' Mirrors GetLeftSlope_degrees but takes the face 1 pitch for DuoPitched roofs, so the two
		' sides of a duo-pitched frame can differ.
		Select Case _parentFrame.RoofType
			Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.MonoPitched, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
				Return _parentBuildingDimensions.RoofPitch_degrees
			Case BuildingDimensions.RoofTypes.DuoPitched
				Return _parentBuildingDimensions.Face1RoofPitch_degrees
			Case BuildingDimensions.RoofTypes.Hipped
				Return _parentBuildingDimensions.HippedRoofPitch_degrees
		End Select
	End Function

	' This section returns end coordinates of members based on hipped roof dimensions
	Public ReadOnly Property LeftHandApexY_mm() As Double
		Get
			' Non-hipped roofs take the apex from the end of the along left-hand rafter stored by
			' UpdateBaySupports. A hipped roof places it at the frame origin Y plus the across
			' plan distance of the hip slope. Roof types not listed return 0.
			Select Case _parentFrame.RoofType
				Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.DuoPitched, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.MonoPitched, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
					Return _alongLeftHandRafter.EndCoordinates_mm.Y
				Case BuildingDimensions.RoofTypes.Hipped
					Return _parentFrame.Origin_mm.Y + _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm
			End Select
		End Get
	End Property

	Public ReadOnly Property LeftHandApexX_mm() As Double
		Get
			' Plan X where the ridge starts, measured from frame X = 0. It is returned for every
			' roof type, not only hipped ones.
			Return _parentFrame.HippedRoofSlopeDistanceAlongOnPlan_mm
		End Get
	End Property

	Public ReadOnly Property RightHandApexY_mm() As Double
		Get
			' Right-hand version of LeftHandApexY_mm. A hipped roof measures the across distance
			' back from the far edge. Example: origin 0, width 12000 and across distance 6000 give
			' 6000, the same as the left apex, so a symmetric hip meets at one ridge line.
			Select Case _parentFrame.RoofType
				Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.DuoPitched, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
					Return _alongRightHandRafter.EndCoordinates_mm.Y
				Case BuildingDimensions.RoofTypes.Hipped
					Return _parentFrame.Origin_mm.Y + (_parentFrame.Width_mm - _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm)
			End Select
		End Get
	End Property

	Public ReadOnly Property RightHandApexX_mm() As Double
		Get
			' Plan X where the ridge ends. Example: length 30000 and along distance 6000 give
			' 24000.
			Return _parentFrame.Length_mm - _parentFrame.HippedRoofSlopeDistanceAlongOnPlan_mm
		End Get
	End Property

	' If left hand eaves does not begin at frame index 0, then subsequent bays extrapolate Length_mm value would return the frame origin value
	Public ReadOnly Property LeftHandEavesY_mm() As Double
		Get
			' With low eaves, the eaves line sits outside the rafter start by half the wall column
			' depth plus the face 3 sheeting, then moves back in by the face 3 eaves beam offset;
			' otherwise only the internal offset is added. Example: start Y 0, column depth 300,
			' sheeting 100 and offset 50 give 0 - (150 + 100) + 50 = -200. Hipped roofs measure
			' from the frame origin Y instead of from a rafter.
			Select Case _parentFrame.RoofType
				Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.DuoPitched, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.MonoPitched, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
					If _parentFrame.LeftHandLowEaves = True Then
						Return _alongLeftHandRafter.StartCoordinates_mm.Y - (_parentFrame.LeftHandWallColumnSectionDepth / 2 + _parentBuildingDimensions.WallFace3SheetingDimension_mm) + _parentBuildingDimensions.WallFace3EavesBeamOffset_mm
					Else
						Return _alongLeftHandRafter.StartCoordinates_mm.Y + _parentBuildingDimensions.InternalEavesBeamOffset_mm
					End If
				Case BuildingDimensions.RoofTypes.Hipped
					Return _parentFrame.Origin_mm.Y - (_parentFrame.LeftHandWallColumnSectionDepth / 2 + _parentBuildingDimensions.WallFace3SheetingDimension_mm) + _parentBuildingDimensions.WallFace3EavesBeamOffset_mm
			End Select
		End Get
	End Property

	Public ReadOnly Property LeftHandEavesX_mm() As Double
		Get
			' The eaves lie outside frame X = 0 by the face 4 sheeting thickness, so this value is
			' negative.
			Return -_parentBuildingDimensions.WallFace4SheetingDimension_mm
		End Get
	End Property

	' If right hand eaves does not begin at frame index 0, then subsequent bays extrapolate Length_mm value would return the frame origin value
	Public ReadOnly Property RightHandEavesY_mm() As Double
		Get
			' Mirror of LeftHandEavesY_mm on the far side: the column half depth and face 1
			' sheeting are added rather than subtracted, and the hipped case starts from origin Y
			' + Width. Example: rafter start Y 12000, depth 300, sheeting 100 and offset 50 give
			' 12000 + 250 + 50 = 12300.
			Select Case _parentFrame.RoofType
				Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.DuoPitched, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
					If _parentFrame.RightHandLowEaves = True Then
						Return _alongRightHandRafter.StartCoordinates_mm.Y + (_parentFrame.RightHandWallColumnSectionDepth / 2 + _parentBuildingDimensions.WallFace1SheetingDimension_mm) + _parentBuildingDimensions.WallFace1EavesBeamOffset_mm
					Else
						Return _alongRightHandRafter.StartCoordinates_mm.Y + _parentBuildingDimensions.InternalEavesBeamOffset_mm
					End If
				Case BuildingDimensions.RoofTypes.Hipped
					Return _parentFrame.Origin_mm.Y + _parentFrame.Width_mm + +(_parentFrame.RightHandWallColumnSectionDepth / 2 + _parentBuildingDimensions.WallFace1SheetingDimension_mm) + _parentBuildingDimensions.WallFace1EavesBeamOffset_mm
			End Select
		End Get
	End Property

	Public ReadOnly Property RightHandEavesX_mm() As Double
		Get
			' The far eaves X is the frame length plus the face 2 sheeting.
			Return _parentFrame.Length_mm + _parentBuildingDimensions.WallFace2SheetingDimension_mm
		End Get
	End Property

	Public ReadOnly Property PlanToPolygon2DF() As Polygon2DF
		Get
			' Builds the plan outline of the bay. Along bays span X from the origin by BaySize_mm
			' and the full frame width in Y; across bays span Y by BaySize_mm and the full frame
			' length in X. On hipped roofs the hip lines become edges: each slope region is traced
			' as its own loop that returns to its first point, and the two loops are joined along
			' one edge of the bay.
			Dim points As New ArrayList
			Dim minX_mm, maxX_mm As Single
			Dim hipY As Double
			Dim peakX As Single
			Dim hipPoint1Y, hipPoint2Y, hipPoint3Y As Single
			Dim minY_mm, maxY_mm As Single
			Dim flatPeakY As Double
			Dim peak1Y, peak2Y, hip1Point1X, hip1Point2X, hip2Point1X, hip2Point2X As Single
			' Along or across is decided by object identity against the owning BuildingBays
			' collection, not by the cached flags.
			If _parentBays Is _parentBuildingBays.AlongTheBuildingBays Then
				minX_mm = _bayOrigin_mm.X
				maxX_mm = minX_mm + _baySize_mm
				Select Case _parentFrame.RoofType
					Case BuildingDimensions.RoofTypes.Hipped
						' peakX and hipPoint1Y are the X positions of the two ridge ends. A point
						' is inserted at either one that falls strictly inside the bay, so the hip
						' line bends there. Example: length 30000, along and across distances
						' 6000, 45 degrees, bay 0 to 7500: the hip depth is 0 at X 0 and 6000 at X
						' 7500, and the ridge start at X 6000 is inside, giving (7500,6000)
						' (7500,0) (0,0) (0,0) (6000,6000) (7500,6000).
						hipY = _parentFrame.HippedRoofSlopeDistanceAlongOnPlan_mm
						peakX = hipY
						hipPoint1Y = _parentFrame.Length_mm - hipY
						hipPoint2Y = HipYIntersectFromX_mm(minX_mm)
						hipPoint3Y = HipYIntersectFromX_mm(maxX_mm)
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y + hipPoint3Y))
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y))
						points.Add(New PointF(minX_mm, _bayOrigin_mm.Y))
						points.Add(New PointF(minX_mm, _bayOrigin_mm.Y + hipPoint2Y))
						If (peakX > minX_mm AndAlso peakX < maxX_mm) Then
							peak1Y = HipYIntersectFromX_mm(peakX)
							points.Add(New PointF(peakX, _bayOrigin_mm.Y + peak1Y))
						End If
						If (hipPoint1Y > minX_mm AndAlso hipPoint1Y < maxX_mm) Then
							peak2Y = HipYIntersectFromX_mm(hipPoint1Y)
							points.Add(New PointF(hipPoint1Y, _bayOrigin_mm.Y + peak2Y))
						End If
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y + hipPoint3Y))
						' Second loop, for the far slope. Hip depths are measured back from the
						' frame width, and the ridge points are visited in reverse X order, so
						' this loop runs the other way round.
						hipPoint2Y = _parentFrame.Width_mm - HipYIntersectFromX_mm(minX_mm)
						hipPoint3Y = _parentFrame.Width_mm - HipYIntersectFromX_mm(maxX_mm)
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y + hipPoint3Y))
						If (hipPoint1Y > minX_mm AndAlso hipPoint1Y < maxX_mm) Then
							peak2Y = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipPoint1Y)
							points.Add(New PointF(hipPoint1Y, _bayOrigin_mm.Y + peak2Y))
						End If
						If (peakX > minX_mm AndAlso peakX < maxX_mm) Then
							peak1Y = _parentFrame.Width_mm - HipYIntersectFromX_mm(peakX)
							points.Add(New PointF(peakX, _bayOrigin_mm.Y + peak1Y))
						End If
						points.Add(New PointF(minX_mm, _bayOrigin_mm.Y + hipPoint2Y))
						points.Add(New PointF(minX_mm, _bayOrigin_mm.Y + _parentFrame.Width_mm))
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y + _parentFrame.Width_mm))
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y + hipPoint3Y))
					Case Else
						' Non-hipped roofs give a plain rectangle.
						points.Add(New PointF(minX_mm, _bayOrigin_mm.Y))
						points.Add(New PointF(minX_mm, _bayOrigin_mm.Y + _parentFrame.Width_mm))
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y + _parentFrame.Width_mm))
						points.Add(New PointF(maxX_mm, _bayOrigin_mm.Y))
				End Select
			Else
				minY_mm = _bayOrigin_mm.Y
				maxY_mm = minY_mm + _baySize_mm
				Select Case _parentFrame.RoofType
					Case BuildingDimensions.RoofTypes.Hipped
						' Across bays take the hip X from the depth relative to the frame origin
						' Y. hip1Point2X holds the across plan distance, which is a Y depth, and a
						' corner is added where it falls strictly inside the bay. The near loop
						' uses X offsets from the bay origin; the far loop uses Length minus those
						' offsets.
						flatPeakY = _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm
						hip1Point2X = flatPeakY
						hip1Point1X = HipXIntersectFromY_mm(minY_mm - _parentFrame.Origin_mm.Y)
						hip2Point1X = HipXIntersectFromY_mm(maxY_mm - _parentFrame.Origin_mm.Y)
						points.Add(New PointF(_bayOrigin_mm.X + hip2Point1X, maxY_mm))
						points.Add(New PointF(_bayOrigin_mm.X, maxY_mm))
						points.Add(New PointF(_bayOrigin_mm.X, minY_mm))
						points.Add(New PointF(_bayOrigin_mm.X + hip1Point1X, minY_mm))
						If (hip1Point2X + _parentFrame.Origin_mm.Y > minY_mm AndAlso hip1Point2X + _parentFrame.Origin_mm.Y < maxY_mm) Then
							hip2Point2X = HipXIntersectFromY_mm(hip1Point2X)
							points.Add(New PointF(_bayOrigin_mm.X + hip2Point2X, _parentFrame.Origin_mm.Y + hip1Point2X))
						End If
						points.Add(New PointF(_bayOrigin_mm.X + hip2Point1X, maxY_mm))
						hip1Point1X = _parentFrame.Length_mm - HipXIntersectFromY_mm(minY_mm - _parentFrame.Origin_mm.Y)
						hip2Point1X = _parentFrame.Length_mm - HipXIntersectFromY_mm(maxY_mm - _parentFrame.Origin_mm.Y)
						points.Add(New PointF(_bayOrigin_mm.X + hip2Point1X, maxY_mm))
						If (hip1Point2X + _parentFrame.Origin_mm.Y > minY_mm AndAlso hip1Point2X + _parentFrame.Origin_mm.Y < maxY_mm) Then
							hip2Point2X = _parentFrame.Length_mm - HipXIntersectFromY_mm(hip1Point2X)
							points.Add(New PointF(_bayOrigin_mm.X + hip2Point2X, _parentFrame.Origin_mm.Y + hip1Point2X))
						End If
						points.Add(New PointF(_bayOrigin_mm.X + hip1Point1X, minY_mm))
						points.Add(New PointF(_bayOrigin_mm.X + _parentFrame.Length_mm, minY_mm))
						points.Add(New PointF(_bayOrigin_mm.X + _parentFrame.Length_mm, maxY_mm))
						points.Add(New PointF(_bayOrigin_mm.X + hip2Point1X, maxY_mm))
					Case Else
						points.Add(New PointF(_bayOrigin_mm.X, minY_mm))
						points.Add(New PointF(_bayOrigin_mm.X, maxY_mm))
						points.Add(New PointF(_bayOrigin_mm.X + _parentFrame.Length_mm, maxY_mm))
						points.Add(New PointF(_bayOrigin_mm.X + _parentFrame.Length_mm, minY_mm))
				End Select
			End If
			' The ArrayList is converted to a typed PointF array for the polygon constructor.
			Return New Polygon2DF(DirectCast(points.ToArray(GetType(PointF)), PointF()))
		End Get
	End Property

	Public ReadOnly Property AlongToPolygon2DF() As Polygon2DF
		Get
			' Along bays give a rectangle of frame width by apex height at the local origin;
			' across bays get an empty polygon.
			If _parentBays Is _parentBuildingBays.AlongTheBuildingBays Then
				Dim points(3) As PointF
				points(0) = New PointF(0, 0)
				points(1) = New PointF(0, 0 + _parentFrame.ApexHeight_mm)
				points(2) = New PointF(0 + _parentFrame.Width_mm, 0 + _parentFrame.ApexHeight_mm)
				points(3) = New PointF(0 + _parentFrame.Width_mm, 0)
				Return New Polygon2DF(points)
			Else
				Return New Polygon2DF()
			End If
		End Get
	End Property

	Public Sub New()
		' Both collections are created through the property setters, so each one gets this bay as
		' its parent, while _parent stays Nothing.
		_parent = Nothing
		BaySupports = New BaySupports
		BayPurlins = New BayPurlins
	End Sub

	Public Sub New(ByVal parent As Object)
		' Stores the parent without calling UpdateParentDependentProperties, so the cached
		' ancestors and slopes stay unset until that method is called.
		Me.New()
		_parent = parent
	End Sub

	Public Sub UpdateBaySupports(ByVal lastFrame As Boolean, ByVal lastBay As Boolean, ByVal leftHandColumnReference As String, ByVal rightHandColumnReference As String, ByVal leftHandColumnCoordinates_mm As Line3DR, ByVal rightHandColumnCoordinates_mm As Line3DR, ByVal rafterReference As String, ByVal alongLeftHandRafterCoordinates_mm As Line3DR, ByVal alongRightHandRafterCoordinates_mm As Line3DR)
		' Rebuilds the members of the bay for a non-hipped roof that has separate left- and
		' right-hand rafter lines. Clearing first makes a repeated call replace the members rather
		' than append to them. Members are added in a fixed order, which fixes the order of ID
		' requests: left column, right column, left rafter, right rafter, each followed by its
		' far-end copy when lastBay is set.
		_baySupports.Clear()
		Dim newSupport As New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Column
			.MemberID = _baySupports.NextUniqueColumnID
			.SectionName = leftHandColumnReference
			.Orientation_Degrees = 0
			.StartCoordinates_mm = leftHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = leftHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		' On the last bay, each member also gets a copy shifted by BaySize_mm in X and flagged out
		' of the along view, so the far end of the run is represented too.
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueColumnID
				.SectionName = leftHandColumnReference
				.Orientation_Degrees = 0
			End With
			With leftHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With leftHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Column
			' The right-hand column of any frame except the last stays only in the along view: it
			' is flagged out of transfer and plan view and gets an empty MemberID instead of a new
			' column ID.
			If lastFrame = True Then
				.MemberID = _baySupports.NextUniqueColumnID
			Else
				.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView
				.MemberID = ""
			End If
			.SectionName = rightHandColumnReference
			.Orientation_Degrees = 180
			.StartCoordinates_mm = rightHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = rightHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				If lastFrame = True Then
					.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
					.MemberID = _baySupports.NextUniqueColumnID
				Else
					.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView Or BaySupport.ExcludeFromTypes.AlongView
					.MemberID = ""
				End If
				.SectionName = rightHandColumnReference
				.Orientation_Degrees = 180
			End With
			With rightHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With rightHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Rafter
			.MemberID = _baySupports.NextUniqueRafterID
			.SectionName = rafterReference
			.RafterMemberType = BaySupport.RafterMemberTypes.LHRafter
			.StartCoordinates_mm = alongLeftHandRafterCoordinates_mm.StartPoint
			.EndCoordinates_mm = alongLeftHandRafterCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		' Kept so that the apex and eaves properties can read the rafter coordinates later.
		_alongLeftHandRafter = newSupport
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Rafter
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.RafterMemberType = BaySupport.RafterMemberTypes.LHRafter
				.StartCoordinates_mm = alongLeftHandRafterCoordinates_mm.StartPoint
				.EndCoordinates_mm = alongLeftHandRafterCoordinates_mm.EndPoint
			End With
			With alongLeftHandRafterCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With alongLeftHandRafterCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Rafter
			.MemberID = _baySupports.NextUniqueRafterID
			.SectionName = rafterReference
			.RafterMemberType = BaySupport.RafterMemberTypes.RHRafter
			.StartCoordinates_mm = alongRightHandRafterCoordinates_mm.StartPoint
			.EndCoordinates_mm = alongRightHandRafterCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		_alongRightHandRafter = newSupport
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Rafter
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.RafterMemberType = BaySupport.RafterMemberTypes.RHRafter
			End With
			With alongRightHandRafterCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With alongRightHandRafterCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If
	End Sub

	Public Sub UpdateBaySupports(ByVal lastFrame As Boolean, ByVal lastBay As Boolean, ByVal leftHandColumnReference As String, ByVal rightHandColumnReference As String, ByVal leftHandColumnCoordinates_mm As Line3DR, ByVal rightHandColumnCoordinates_mm As Line3DR, ByVal rafterReference As String, ByVal rafterCoordinates_mm As Line3DR)
		' Overload for a single rafter line. Column handling is identical, but only a left-hand
		' rafter is created. _alongRightHandRafter is not touched, so it keeps whatever an earlier
		' call stored, and the right-hand apex and eaves properties still read that.
		_baySupports.Clear()
		Dim newSupport As New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Column
			.MemberID = _baySupports.NextUniqueColumnID
			.SectionName = leftHandColumnReference
			.Orientation_Degrees = 0
			.StartCoordinates_mm = leftHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = leftHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueColumnID
				.SectionName = leftHandColumnReference
				.Orientation_Degrees = 0
			End With
			With leftHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With leftHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Column
			If lastFrame = True Then
				.MemberID = _baySupports.NextUniqueColumnID
			Else
				.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView
				.MemberID = ""
			End If
			.SectionName = rightHandColumnReference
			.Orientation_Degrees = 180
			.StartCoordinates_mm = rightHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = rightHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				If lastFrame = True Then
					.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
					.MemberID = _baySupports.NextUniqueColumnID
				Else
					.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView Or BaySupport.ExcludeFromTypes.AlongView
					.MemberID = ""
				End If
				.SectionName = rightHandColumnReference
				.Orientation_Degrees = 180
			End With
			With rightHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With rightHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Rafter
			.MemberID = _baySupports.NextUniqueRafterID
			.SectionName = rafterReference
			.RafterMemberType = BaySupport.RafterMemberTypes.LHRafter
			.StartCoordinates_mm = rafterCoordinates_mm.StartPoint
			.EndCoordinates_mm = rafterCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		_alongLeftHandRafter = newSupport
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Rafter
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.RafterMemberType = BaySupport.RafterMemberTypes.LHRafter
				.StartCoordinates_mm = rafterCoordinates_mm.StartPoint
				.EndCoordinates_mm = rafterCoordinates_mm.EndPoint
			End With
			With rafterCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With rafterCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If
	End Sub

	Public Sub UpdateHippedRoofBaySupportsAlong(ByVal lastFrame As Boolean, ByVal lastBay As Boolean, ByVal southFaceColumnReference As String, ByVal northFaceColumnReference As String, ByVal leftHandColumnCoordinates_mm As Line3DR, ByVal rightHandColumnCoordinates_mm As Line3DR, ByVal rafterReference As String, ByVal rafterSlopeTop_mm As Double, ByVal rafterSlopeBottom_mm As Double)
		' Adds the members of one along-the-building bay of a hipped roof, and, unlike
		' UpdateBaySupports, does not clear the collection first. After the columns it places
		' rafters from each eaves up to the hip line at the start X of the bay, adds a flat
		' central rafter when that X lies in a hip end, then splits each hip line into raker
		' segments at across-bay boundaries and bay ends. Needs the parent chain cached.
		Dim hipIntersectX_mm As Double
		Dim pitchZCoordinate_mm As Double
		Dim pitchIntersectY_mm As Double
		Dim pitchIntersectX_mm As Double
		Dim alignedFrameIndex As Integer
		Dim rightInterceptX_mm As Double
		Dim newSupport As New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Column
			.MemberID = _baySupports.NextUniqueColumnID
			.SectionName = southFaceColumnReference
			.Orientation_Degrees = 0
			.StartCoordinates_mm = leftHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = leftHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueColumnID
				.SectionName = southFaceColumnReference
				.Orientation_Degrees = 0
			End With
			With leftHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With leftHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			.SupportType = BaySupport.SupportTypes.Column
			If lastFrame = True Then
				.MemberID = _baySupports.NextUniqueColumnID
			Else
				.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView
				.MemberID = ""
			End If
			.SectionName = northFaceColumnReference
			.Orientation_Degrees = 180
			.StartCoordinates_mm = rightHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = rightHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				If lastFrame = True Then
					.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
					.MemberID = _baySupports.NextUniqueColumnID
				Else
					.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView Or BaySupport.ExcludeFromTypes.AlongView
					.MemberID = ""
				End If
				.SectionName = northFaceColumnReference
				.Orientation_Degrees = 180
			End With
			With rightHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			With rightHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X + _baySize_mm, .Y, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		' Ridge ends on plan: the left intercept is at X = along distance and the right one at
		' Length - along distance. HipYIntersectFromX_mm returns the across distance at both.
		Dim hipEndX_mm As Double = _parentFrame.HippedRoofSlopeDistanceAlongOnPlan_mm
		Dim leftInterceptX_mm As Double = hipEndX_mm
		Dim leftInterceptY_mm As Double
		leftInterceptY_mm = HipYIntersectFromX_mm(leftInterceptX_mm)
		rightInterceptX_mm = _parentFrame.Length_mm - hipEndX_mm
		Dim rightInterceptY_mm As Double = HipYIntersectFromX_mm(rightInterceptX_mm)
		' The X span of this bay in absolute X, compared against hip positions measured from frame
		' X = 0.
		Dim hipStartX_mm As Single = _bayOrigin_mm.X
		Dim hipEndXc_mm As Single = hipStartX_mm + _baySize_mm
		Dim hipStartY_mm As Double
		Dim hipEndY_mm As Double
		hipStartY_mm = HipYIntersectFromX_mm(hipStartX_mm)
		hipEndY_mm = HipYIntersectFromX_mm(hipEndXc_mm)
		' A near-side rafter is only made where the hip line is above the eaves at the start X of
		' the bay, so a bay starting at a hip corner, where the depth is 0, gets none. It rises
		' from the eaves at origin Y by HipZIntersectFromY_mm of the hip depth. A bay starting
		' inside either hip end gets the flat rafter type.
		If hipStartY_mm > 0 Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Rafter
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				If (_bayOrigin_mm.X < hipEndX_mm OrElse BayOrigin_mm.X > _parentFrame.Length_mm - hipEndX_mm) Then
					.RafterMemberType = BaySupport.RafterMemberTypes.FlatLHRafter
				Else
					.RafterMemberType = BaySupport.RafterMemberTypes.LHRafter
				End If
				.StartCoordinates_mm = New Point3DR(hipStartX_mm, BayOrigin_mm.Y, rafterSlopeBottom_mm)
				.EndCoordinates_mm = New Point3DR(hipStartX_mm, BayOrigin_mm.Y + hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(hipStartY_mm))
			End With
			_baySupports.Add(newSupport)
		End If

		' Far-side rafter: depths are measured back from the frame width, and the rafter is
		' skipped where the hip reaches the far eaves.
		hipStartY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipStartX_mm)
		hipEndY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipEndXc_mm)
		If hipStartY_mm < _parentFrame.Width_mm Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Rafter
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				If (_bayOrigin_mm.X < hipEndX_mm OrElse BayOrigin_mm.X > _parentFrame.Length_mm - hipEndX_mm) Then
					.RafterMemberType = BaySupport.RafterMemberTypes.FlatRHRafter
				Else
					.RafterMemberType = BaySupport.RafterMemberTypes.RHRafter
				End If
				.StartCoordinates_mm = New Point3DR(hipStartX_mm, BayOrigin_mm.Y + _parentFrame.Width_mm, rafterSlopeBottom_mm)
				.EndCoordinates_mm = New Point3DR(hipStartX_mm, BayOrigin_mm.Y + hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(hipStartY_mm))
			End With
			_baySupports.Add(newSupport)
		End If

		' Inside a hip end, the two hip lines at the start X are joined by a flat central rafter.
		' It is out of the along view, and ExcludedPurlinBaySupportAtPointAlong ignores this
		' rafter type.
		If (_bayOrigin_mm.X < hipEndX_mm OrElse BayOrigin_mm.X > _parentFrame.Length_mm - hipEndX_mm) Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Rafter
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.RafterMemberType = BaySupport.RafterMemberTypes.FlatCentralRafter
				hipStartY_mm = HipYIntersectFromX_mm(hipStartX_mm)
				.StartCoordinates_mm = New Point3DR(hipStartX_mm, BayOrigin_mm.Y + hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(hipStartY_mm))
				hipStartY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipStartX_mm)
				.EndCoordinates_mm = New Point3DR(hipStartX_mm, BayOrigin_mm.Y + hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(hipStartY_mm))
			End With
			_baySupports.Add(newSupport)
		End If
		' This section deals with the raker rafter lying between the eaves beam and the ridge of a hipped roof
		If _bayOrigin_mm.X < hipEndX_mm Then
			' pitchIntersect holds the last point reached on the hip line, starting at the start X
			' of the bay. Across bays are walked from index 0 while their far edge is short of the
			' ridge depth. Where the hip crosses that edge inside this bay, a raker runs to the
			' crossing. Example at 45 degrees: across bays 3000 deep, ridge depth 6000, bay X 0 to
			' 4000 give (0,0) to (3000,3000) and then (3000,3000) to (4000,4000).
			hipStartY_mm = HipYIntersectFromX_mm(hipStartX_mm)
			hipEndY_mm = HipYIntersectFromX_mm(hipEndXc_mm)
			Dim previousBay As Bay
			pitchIntersectX_mm = hipStartX_mm
			pitchIntersectY_mm = hipStartY_mm
			alignedFrameIndex = 0
			Do While _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BayOrigin_mm.Y - _parentFrame.Origin_mm.Y + _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BaySize_mm < leftInterceptY_mm
				' this section deals with bays that lie between the ridge of the hipped roof on the east side of the building
				previousBay = _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex)
				' pitchZCoordinate_mm holds the far edge depth of that across bay relative to the
				' frame origin Y, not a height.
				pitchZCoordinate_mm = previousBay.BayOrigin_mm.Y - _parentFrame.Origin_mm.Y + _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BaySize_mm
				' Dividing the depth by tan(plan angle) gives the X where the rising hip reaches
				' it, the inverse of HipYIntersectFromX_mm on that part.
				hipIntersectX_mm = pitchZCoordinate_mm / Math.Tan(_parentFrame.HippedRoofPlanAngle_radians)
				If hipIntersectX_mm > hipStartX_mm AndAlso hipIntersectX_mm < hipEndXc_mm AndAlso hipIntersectX_mm < leftInterceptX_mm Then
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.HipRaker
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
						pitchIntersectX_mm = hipIntersectX_mm
						pitchIntersectY_mm = pitchZCoordinate_mm
						.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
					End With
					_baySupports.Add(newSupport)
					' The same raker object is also added to each across bay whose Y range holds
					' both of its ends; the test is inclusive, and the two bays share the
					' instance.
					For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
						If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
							If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
								testBay.BaySupports.Add(newSupport)
							End If
						End If
					Next
				End If
				alignedFrameIndex += 1
			Loop

			' Closing raker from the last crossing to the end X of the bay or to the ridge start,
			' whichever comes first.
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.HipRaker
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
				If hipEndXc_mm < leftInterceptX_mm Then
					pitchIntersectX_mm = hipEndXc_mm
					pitchIntersectY_mm = hipEndY_mm
				Else
					pitchIntersectX_mm = leftInterceptX_mm
					pitchIntersectY_mm = leftInterceptY_mm
				End If
				.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
			End With
			_baySupports.Add(newSupport)

			For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
				If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
					If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
						testBay.BaySupports.Add(newSupport)
					End If
				End If
			Next
		End If

		' Right hip end, for bays ending past the ridge end. The walk starts at the ridge end if
		' it lies inside the bay, otherwise at the bay start. Crossings are measured back from the
		' frame length. Each raker records the earlier point as EndCoordinates and the new
		' crossing as StartCoordinates, the reverse of the left-hand loop. These rakers are kept
		' out of the along view.
		If _bayOrigin_mm.X + _baySize_mm > _parentFrame.Length_mm - hipEndX_mm Then
			hipStartY_mm = HipYIntersectFromX_mm(hipStartX_mm)
			hipEndY_mm = HipYIntersectFromX_mm(hipEndXc_mm)

			' right hand bays
			Dim previousBay As Bay
			If rightInterceptX_mm > hipStartX_mm Then
				pitchIntersectX_mm = rightInterceptX_mm
				pitchIntersectY_mm = rightInterceptY_mm
			Else
				pitchIntersectX_mm = hipStartX_mm
				pitchIntersectY_mm = hipStartY_mm
			End If
			alignedFrameIndex = 0
			' Across bays are again walked from index 0, stopping at the ridge depth.
			Do While _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BayOrigin_mm.Y - _parentFrame.Origin_mm.Y + _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BaySize_mm < rightInterceptY_mm
				previousBay = _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex)
				pitchZCoordinate_mm = previousBay.BayOrigin_mm.Y - _parentFrame.Origin_mm.Y + _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BaySize_mm
				hipIntersectX_mm = pitchZCoordinate_mm / Math.Tan(_parentFrame.HippedRoofPlanAngle_radians)
				hipIntersectX_mm = _parentFrame.Length_mm - hipIntersectX_mm
				If hipIntersectX_mm > hipStartX_mm AndAlso hipIntersectX_mm < hipEndXc_mm AndAlso hipIntersectX_mm > rightInterceptX_mm Then
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.HipRaker
						.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
						pitchIntersectX_mm = hipIntersectX_mm
						pitchIntersectY_mm = pitchZCoordinate_mm
						.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
					End With
					_baySupports.Add(newSupport)
					For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
						If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
							If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
								testBay.BaySupports.Add(newSupport)
							End If
						End If
					Next
				End If
				alignedFrameIndex += 1
			Loop

			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.HipRaker
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
				pitchIntersectX_mm = hipEndXc_mm
				pitchIntersectY_mm = hipEndY_mm
				.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
			End With
			_baySupports.Add(newSupport)
			For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
				If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
					If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
						testBay.BaySupports.Add(newSupport)
					End If
				End If
			Next
		End If

		' west face bays
		If _bayOrigin_mm.X < hipEndX_mm Then
			hipStartY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipStartX_mm)
			hipEndY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipEndXc_mm)
			Dim previousBay As Bay
			pitchIntersectX_mm = hipStartX_mm
			pitchIntersectY_mm = hipStartY_mm
			alignedFrameIndex = _parentBuildingBays.AcrossTheBuildingBays.Count - 1
			Do While _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BayOrigin_mm.Y - _parentFrame.Origin_mm.Y > leftInterceptY_mm
				previousBay = _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex)
				pitchZCoordinate_mm = previousBay.BayOrigin_mm.Y - _parentFrame.Origin_mm.Y
				hipIntersectX_mm = (_parentFrame.Width_mm - pitchZCoordinate_mm) / Math.Tan(_parentFrame.HippedRoofPlanAngle_radians)
				If hipIntersectX_mm > hipStartX_mm AndAlso hipIntersectX_mm < hipEndXc_mm AndAlso hipIntersectX_mm < leftInterceptX_mm Then
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.HipRaker
						.ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
						pitchIntersectX_mm = hipIntersectX_mm
						pitchIntersectY_mm = pitchZCoordinate_mm
						.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
					End With
					_baySupports.Add(newSupport)
					For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
						If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
							If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
								testBay.BaySupports.Add(newSupport)
							End If
						End If
					Next
				End If
				alignedFrameIndex -= 1
			Loop

			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.HipRaker
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
				If hipEndXc_mm < leftInterceptX_mm Then
					pitchIntersectX_mm = hipEndXc_mm
					pitchIntersectY_mm = hipEndY_mm
				Else
					pitchIntersectX_mm = leftInterceptX_mm
					pitchIntersectY_mm = leftInterceptY_mm
				End If
				.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
			End With
			_baySupports.Add(newSupport)
			For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
				If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
					If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
						testBay.BaySupports.Add(newSupport)
					End If
				End If
			Next
		End If

		' west end bays
		If _bayOrigin_mm.X + _baySize_mm > _parentFrame.Length_mm - hipEndX_mm Then
			hipStartY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipStartX_mm)
			hipEndY_mm = _parentFrame.Width_mm - HipYIntersectFromX_mm(hipEndXc_mm)
			Dim previousBay As Bay
			If rightInterceptX_mm > hipStartX_mm Then
				pitchIntersectX_mm = rightInterceptX_mm
				pitchIntersectY_mm = _parentFrame.Width_mm - rightInterceptY_mm
			Else
				pitchIntersectX_mm = hipStartX_mm
				pitchIntersectY_mm = hipStartY_mm
			End If

			alignedFrameIndex = _parentBuildingBays.AcrossTheBuildingBays.Count - 1
			Do While _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex).BayOrigin_mm.Y - _parentFrame.Origin_mm.Y > rightInterceptY_mm
				previousBay = _parentBuildingBays.AcrossTheBuildingBays(alignedFrameIndex)
				pitchZCoordinate_mm = previousBay.BayOrigin_mm.Y - _parentFrame.Origin_mm.Y
				hipIntersectX_mm = (_parentFrame.Width_mm - pitchZCoordinate_mm) / Math.Tan(_parentFrame.HippedRoofPlanAngle_radians)
				hipIntersectX_mm = _parentFrame.Length_mm - hipIntersectX_mm
				If hipIntersectX_mm > hipStartX_mm AndAlso hipIntersectX_mm < hipEndXc_mm AndAlso hipIntersectX_mm > rightInterceptX_mm Then
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.HipRaker
						.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView Or BaySupport.ExcludeFromTypes.AcrossView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
						pitchIntersectX_mm = hipIntersectX_mm
						pitchIntersectY_mm = pitchZCoordinate_mm
						.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
					End With
					_baySupports.Add(newSupport)
					For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
						If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
							If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
								testBay.BaySupports.Add(newSupport)
							End If
						End If
					Next
				End If
				alignedFrameIndex -= 1
			Loop

			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.HipRaker
				.ExcludeFrom = BaySupport.ExcludeFromTypes.AlongView Or BaySupport.ExcludeFromTypes.AcrossView
				.MemberID = _baySupports.NextUniqueRafterID
				.SectionName = rafterReference
				.EndCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
				pitchIntersectX_mm = hipEndXc_mm
				pitchIntersectY_mm = hipEndY_mm
				.StartCoordinates_mm = New Point3DR(pitchIntersectX_mm, _bayOrigin_mm.Y + pitchIntersectY_mm, rafterSlopeBottom_mm + HipZIntersectFromY_mm(pitchIntersectY_mm))
			End With
			_baySupports.Add(newSupport)
			For Each testBay As Bay In _parentBuildingBays.AcrossTheBuildingBays
				If newSupport.StartCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.StartCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
					If newSupport.EndCoordinates_mm.Y >= testBay.BayOrigin_mm.Y AndAlso newSupport.EndCoordinates_mm.Y <= testBay.BayOrigin_mm.Y + testBay.BaySize_mm Then
						testBay.BaySupports.Add(newSupport)
					End If
				End If
			Next
		End If
	End Sub

	Public Sub UpdateHippedRoofBaySupportsAcross(ByVal lastFrame As Boolean, ByVal firstBay As Boolean, ByVal lastBay As Boolean, ByVal westFaceColumnReference As String, ByVal eastFaceColumnReference As String, ByVal leftHandColumnCoordinates_mm As Line3DR, ByVal rightHandColumnCoordinates_mm As Line3DR, ByVal rafterReference As String, ByVal rafterSlopeTop_mm As Double, ByVal rafterSlopeBottom_mm As Double)
		' Adds the members of one across-the-building bay of a hipped roof, again without
		' clearing. The first face columns of the bay are ordinary columns and later ones are
		' gable posts. The last bay also gets copies shifted by BaySize_mm in Y. Jack rafters are
		' then laid along X at the start depth of the bay, from each gable toward the ridge, split
		' at along-bay boundaries and where the hip crosses this depth.
		Dim rightInterceptX_mm As Double
		Dim index As Integer
		Dim newSupport As New BaySupport
		With newSupport
			If firstBay Then
				.SupportType = BaySupport.SupportTypes.Column
			Else
				.SupportType = BaySupport.SupportTypes.GablePost
			End If
			.MemberID = _baySupports.NextUniqueColumnID
			.SectionName = westFaceColumnReference
			.Orientation_Degrees = 270
			.StartCoordinates_mm = leftHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = leftHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				' Unlike the along method, only the far-end copy depends on lastFrame; the main
				' column always requests a new column ID.
				If lastFrame Then
					.ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
					.MemberID = _baySupports.NextUniqueColumnID
				Else
					.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView Or BaySupport.ExcludeFromTypes.AcrossView
					.MemberID = ""
				End If
				.SectionName = westFaceColumnReference
				.Orientation_Degrees = 270
			End With
			With leftHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X, .Y + _baySize_mm, .Z)
			End With
			With leftHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X, .Y + _baySize_mm, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		newSupport = New BaySupport
		With newSupport
			If firstBay Then
				.SupportType = BaySupport.SupportTypes.Column
			Else
				.SupportType = BaySupport.SupportTypes.GablePost
			End If
			.MemberID = _baySupports.NextUniqueColumnID
			.SectionName = eastFaceColumnReference
			.Orientation_Degrees = 90
			.StartCoordinates_mm = rightHandColumnCoordinates_mm.StartPoint
			.EndCoordinates_mm = rightHandColumnCoordinates_mm.EndPoint
		End With
		_baySupports.Add(newSupport)
		If lastBay = True Then
			newSupport = New BaySupport
			With newSupport
				.SupportType = BaySupport.SupportTypes.Column
				If lastFrame = True Then
					.ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
					.MemberID = _baySupports.NextUniqueColumnID
				Else
					.ExcludeFrom = BaySupport.ExcludeFromTypes.FastrakTransfer Or BaySupport.ExcludeFromTypes.PlanView Or BaySupport.ExcludeFromTypes.AcrossView
					.MemberID = ""
				End If
				.SectionName = eastFaceColumnReference
				.Orientation_Degrees = 90
			End With
			With rightHandColumnCoordinates_mm.StartPoint
				newSupport.StartCoordinates_mm = New Point3DR(.X, .Y + _baySize_mm, .Z)
			End With
			With rightHandColumnCoordinates_mm.EndPoint
				newSupport.EndCoordinates_mm = New Point3DR(.X, .Y + _baySize_mm, .Z)
			End With
			_baySupports.Add(newSupport)
		End If

		Dim hipEndY_mm As Double = _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm
		Dim leftInterceptY_mm As Double = hipEndY_mm
		Dim hipStartY_mm, hipEndYc_mm As Single
		hipStartY_mm = _bayOrigin_mm.Y
		hipEndYc_mm = hipStartY_mm + _baySize_mm
		' Hip X at the start depth of this bay, with the depth taken relative to the frame origin
		' Y.
		Dim leftInterceptX_mm As Double = HipXIntersectFromY_mm(hipStartY_mm - _parentFrame.Origin_mm.Y)
		Dim rightInterceptX_mm_c As Double = HipXIntersectFromY_mm(hipEndYc_mm - _parentFrame.Origin_mm.Y)

		' Jacks are laid only where the hip has moved away from the gable at this depth; at depth
		' 0 the hip corner is at X 0 and nothing is added. rightInterceptX_mm is reused as the
		' ridge start X, where the walk over along bays stops.
		If leftInterceptX_mm > 0 Then
			Dim jackStartX_mm As Double = _bayOrigin_mm.X
			rightInterceptX_mm = HipXIntersectFromY_mm(leftInterceptY_mm)
			Dim bayEndX_mm As Double
			Dim jackStartIntercept As Boolean
			For index = 0 To _parentBuildingBays.AlongTheBuildingBays.Count - 1
				Dim testBay As Bay = _parentBuildingBays.AlongTheBuildingBays(index)
				If testBay.BayOrigin_mm.X >= rightInterceptX_mm Then Exit For
				' An along bay lying wholly past the hip crossing is in the central strip. A jack
				' is laid across it only when the ridge depth falls strictly inside this across
				' bay or the one at index _bayNumber - 2; otherwise the walk stops. Such jacks are
				' out of the across view.
				If testBay.BayOrigin_mm.X >= leftInterceptX_mm Then
					jackStartIntercept = False

					If leftInterceptY_mm + _parentFrame.Origin_mm.Y > hipStartY_mm AndAlso leftInterceptY_mm + _parentFrame.Origin_mm.Y < hipEndYc_mm Then
						jackStartIntercept = True
					ElseIf _bayNumber > 1 Then
						Dim previousBay As Bay = _parentBuildingBays.AcrossTheBuildingBays(_bayNumber - 2)
						If leftInterceptY_mm + _parentFrame.Origin_mm.Y > previousBay.BayOrigin_mm.Y AndAlso leftInterceptY_mm + _parentFrame.Origin_mm.Y < previousBay.BayOrigin_mm.Y + previousBay.BaySize_mm Then
							jackStartIntercept = True
						End If
					End If

					If Not jackStartIntercept Then Exit For
					bayEndX_mm = testBay.BayOrigin_mm.X + testBay.BaySize_mm
					' left hand side bay considerations
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.JackRafter
						.ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.StartCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
						jackStartX_mm = bayEndX_mm
						.EndCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
					End With
					_baySupports.Add(newSupport)
				Else
					' A bay that starts before the hip crossing is split at the crossing if it
					' contains it: the part up to the hip stays in the across view and the rest is
					' excluded. Example at 45 degrees with start depth 2000: along bays 0 to 1500
					' and 1500 to 4000 give jacks 0-1500, 1500-2000 and 2000-4000, and only the
					' last is excluded.
					bayEndX_mm = testBay.BayOrigin_mm.X + testBay.BaySize_mm
					If bayEndX_mm > leftInterceptX_mm Then
						newSupport = New BaySupport
						With newSupport
							.SupportType = BaySupport.SupportTypes.JackRafter
							.MemberID = _baySupports.NextUniqueRafterID
							.SectionName = rafterReference
							' Heights come from HipZIntersectFromX_mm at each end, so a jack rises
							' through the hip end and is level in the central part.
							.StartCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
							jackStartX_mm = leftInterceptX_mm
							.EndCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
						End With
						_baySupports.Add(newSupport)
					End If
					' non-hippedRoof bay considerations
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.JackRafter
						If bayEndX_mm > leftInterceptX_mm Then .ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.StartCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
						jackStartX_mm = bayEndX_mm
						.EndCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
					End With
					_baySupports.Add(newSupport)
				End If
			Next
		End If

		' Mirror for the far gable: the hip crossing is Length minus the near value, jacks start
		' at origin X + Length, and the along bays are walked from the last one down, stopping at
		' the ridge end. The split uses bay starts in place of bay ends.
		rightInterceptX_mm = _parentFrame.Length_mm - HipXIntersectFromY_mm(hipStartY_mm - _parentFrame.Origin_mm.Y)
		rightInterceptX_mm_c = _parentFrame.Length_mm - HipXIntersectFromY_mm(hipEndYc_mm - _parentFrame.Origin_mm.Y)
		If rightInterceptX_mm < _parentFrame.Length_mm Then
			Dim jackStartX_mm As Double = _bayOrigin_mm.X + _parentFrame.Length_mm
			leftInterceptX_mm = _parentFrame.Length_mm - HipXIntersectFromY_mm(leftInterceptY_mm)
			Dim bayEndX_mm As Double
			Dim bayStartX_mm As Double
			Dim jackStartIntercept As Boolean
			For index = _parentBuildingBays.AlongTheBuildingBays.Count - 1 To 0 Step -1
				Dim testBay As Bay = _parentBuildingBays.AlongTheBuildingBays(index)
				If testBay.BayOrigin_mm.X + testBay.BaySize_mm <= leftInterceptX_mm Then Exit For
				If testBay.BayOrigin_mm.X + testBay.BaySize_mm <= rightInterceptX_mm Then
					jackStartIntercept = False

					If leftInterceptY_mm + _parentFrame.Origin_mm.Y > hipStartY_mm AndAlso leftInterceptY_mm + _parentFrame.Origin_mm.Y < hipEndYc_mm Then
						jackStartIntercept = True
					ElseIf _bayNumber > 1 Then
						Dim previousBay As Bay = _parentBuildingBays.AcrossTheBuildingBays(_bayNumber - 2)
						If leftInterceptY_mm + _parentFrame.Origin_mm.Y > previousBay.BayOrigin_mm.Y AndAlso leftInterceptY_mm + _parentFrame.Origin_mm.Y < previousBay.BayOrigin_mm.Y + previousBay.BaySize_mm Then
							jackStartIntercept = True
						End If
					End If

					If Not jackStartIntercept Then Exit For
					bayStartX_mm = testBay.BayOrigin_mm.X
					' left hand side bay considerations
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.JackRafter
						.ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.StartCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
						jackStartX_mm = bayStartX_mm
						.EndCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
					End With
					_baySupports.Add(newSupport)
				Else
					bayStartX_mm = testBay.BayOrigin_mm.X
					If bayStartX_mm < rightInterceptX_mm Then
						newSupport = New BaySupport
						With newSupport
							.SupportType = BaySupport.SupportTypes.JackRafter
							.MemberID = _baySupports.NextUniqueRafterID
							.SectionName = rafterReference
							.StartCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
							jackStartX_mm = rightInterceptX_mm
							.EndCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
						End With
						_baySupports.Add(newSupport)
					End If
					' non-hippedRoof bay considerations
					newSupport = New BaySupport
					With newSupport
						.SupportType = BaySupport.SupportTypes.JackRafter
						If bayStartX_mm < rightInterceptX_mm Then .ExcludeFrom = BaySupport.ExcludeFromTypes.AcrossView
						.MemberID = _baySupports.NextUniqueRafterID
						.SectionName = rafterReference
						.StartCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
						jackStartX_mm = bayStartX_mm
						.EndCoordinates_mm = New Point3DR(jackStartX_mm, hipStartY_mm, rafterSlopeBottom_mm + HipZIntersectFromX_mm(jackStartX_mm))
					End With
					_baySupports.Add(newSupport)
				End If
			Next
		End If
	End Sub

	Public Function HipYIntersectFromX_mm(ByVal x As Double) As Double
		' Depth on plan of the near hip line at frame X: it rises at tan(plan angle) over the
		' first hip end, falls symmetrically over the last one, and equals the across distance
		' along the ridge. Example: length 30000, along distance 6000, 45 degrees: X 3000 and X
		' 27000 both give 3000, and X 15000 gives the across distance. A negative X gives a
		' negative depth.
		Dim hipEndX_mm As Double = _parentFrame.HippedRoofSlopeDistanceAlongOnPlan_mm
		If x < hipEndX_mm Then
			Return Math.Tan(_parentFrame.HippedRoofPlanAngle_radians) * x
		ElseIf x > _parentFrame.Length_mm - hipEndX_mm Then
			Return Math.Tan(_parentFrame.HippedRoofPlanAngle_radians) * (_parentFrame.Length_mm - x)
		Else
			Return _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm
		End If
	End Function

	''' <summary>
	''' Plan X of the hip at depth y from the near eaves. It is y / tan(plan angle) up to the
	''' across distance, then measured from the far eaves. Example: width 12000, across distance
	''' 6000, 45 degrees: y 2000 and y 10000 both give 2000.
	''' </summary>
	Public Function HipXIntersectFromY_mm(ByVal y As Double) As Double
		Dim hipEndY_mm As Double = _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm
		' Callers pass the depth relative to the frame origin Y, subtracting Origin_mm.Y first
		' where they start from absolute values.
		If y < hipEndY_mm Then Return y / Math.Tan(_parentFrame.HippedRoofPlanAngle_radians)
		Return (_parentFrame.Width_mm - y) / Math.Tan(_parentFrame.HippedRoofPlanAngle_radians)
	End Function

	Public Function HipZIntersectFromY_mm(ByVal y As Double) As Double
		' Height above the eaves line at plan depth y: it rises at tan(pitch) from the near eaves
		' up to the across distance and is then measured from the far eaves, with no flat middle
		' value. Example at 15 degrees (tan about 0.268): y 4000 gives about 1072.
		Dim hipEndY_mm As Double = _parentFrame.HippedRoofSlopeDistanceAcrossOnPlan_mm
		If y < hipEndY_mm Then Return Math.Tan(_parentFrame.HippedRoofPitch_radians) * y
		Return Math.Tan(_parentFrame.HippedRoofPitch_radians) * (_parentFrame.Width_mm - y)
	End Function

	Public Function HipZIntersectFromX_mm(ByVal x As Double) As Double
		' Height at plan X along the building: it rises over the first hip end, falls over the
		' last one, and is the fixed HippedRoofHeightOfSlope_mm in between.
		Dim hipEndX_mm As Double = _parentFrame.HippedRoofSlopeDistanceAlongOnPlan_mm
		If x < hipEndX_mm Then Return Math.Tan(_parentFrame.HippedRoofPitch_radians) * x
		If x > _parentFrame.Length_mm - hipEndX_mm Then Return Math.Tan(_parentFrame.HippedRoofPitch_radians) * (_parentFrame.Length_mm - x)
		Return _parentFrame.HippedRoofHeightOfSlope_mm
	End Function

	' This section returns baySupport objects that lie beneath the considered purlin point
	Public Function PurlinBaySupportAtPointAlong(ByVal y_mm As Double) As BaySupport
		' Returns the first rafter or hip raker still in the along view whose Y range, shifted by
		' the purlin offset, contains y_mm; otherwise it returns Nothing. The offset is the
		' sheeting depth plus half the rafter depth, projected by the slope across the support.
		' Example: sheeting 100, depth 200 and 30 degrees shift the range by 100, so a rafter from
		' Y 0 to 6000 matches 5900 but not 5950.
		Dim purlinConsiderationOffset_mm As Double
		purlinConsiderationOffset_mm = _parentBuildingDimensions.RoofSheetingDimension_mm + _parentBuildingDimensions.RoofRafterSectionDepth / 2
		For Each baySupport As BaySupport In _baySupports
			With baySupport
				' Flags are combined bitwise, so any support whose ExcludeFrom lacks the
				' along-view bit is kept, whatever other bits it carries.
				If (.ExcludeFrom And BaySupport.ExcludeFromTypes.AlongView) <> BaySupport.ExcludeFromTypes.AlongView Then
					If .SupportType = BaySupport.SupportTypes.Rafter OrElse .SupportType = BaySupport.SupportTypes.HipRaker Then
						Dim purlinZOffset_mm As Double = (Math.Sin(.SlopeAcross_radians) * purlinConsiderationOffset_mm)
						Dim purlinMaxY_mm As Double = Math.Max(.StartCoordinates_mm.Y - purlinZOffset_mm, .EndCoordinates_mm.Y - purlinZOffset_mm)
						Dim purlinMinY_mm As Double = Math.Min(.StartCoordinates_mm.Y - purlinZOffset_mm, .EndCoordinates_mm.Y - purlinZOffset_mm)
						' The first match in collection order wins, even where ranges overlap.
						If purlinMinY_mm <= y_mm AndAlso purlinMaxY_mm >= y_mm Then Return baySupport
					End If
				End If
			End With
		Next
		Return Nothing
	End Function

	Public Function ExcludedPurlinBaySupportAtPointAlong(ByVal y_mm As Double) As BaySupport
		' Same test limited to supports flagged out of the along view; flat central rafters are
		' never returned.
		Dim purlinConsiderationOffset_mm As Double
		purlinConsiderationOffset_mm = _parentBuildingDimensions.RoofSheetingDimension_mm + _parentBuildingDimensions.RoofRafterSectionDepth / 2
		For Each baySupport As BaySupport In _baySupports
			With baySupport
				If (.ExcludeFrom And BaySupport.ExcludeFromTypes.AlongView) = BaySupport.ExcludeFromTypes.AlongView Then
					If (.SupportType = BaySupport.SupportTypes.Rafter AndAlso .RafterMemberType <> BaySupport.RafterMemberTypes.FlatCentralRafter) OrElse .SupportType = BaySupport.SupportTypes.HipRaker Then
						Dim purlinZOffset_mm As Double = (Math.Sin(.SlopeAcross_radians) * purlinConsiderationOffset_mm)
						Dim purlinMaxY_mm As Double = Math.Max(.StartCoordinates_mm.Y - purlinZOffset_mm, .EndCoordinates_mm.Y - purlinZOffset_mm)
						Dim purlinMinY_mm As Double = Math.Min(.StartCoordinates_mm.Y - purlinZOffset_mm, .EndCoordinates_mm.Y - purlinZOffset_mm)
						If purlinMinY_mm <= y_mm AndAlso purlinMaxY_mm >= y_mm Then Return baySupport
					End If
				End If
			End With
		Next
		Return Nothing
	End Function

	Public Function PurlinBaySupportAtPointAcross(ByVal x_mm As Double) As BaySupport
		' Across-view counterpart: jack rafters and hip rakers are matched on their X range,
		' shifted by the offset projected with SlopeAlong_radians.
		Dim purlinConsiderationOffset_mm As Double
		purlinConsiderationOffset_mm = _parentBuildingDimensions.RoofSheetingDimension_mm + _parentBuildingDimensions.RoofRafterSectionDepth / 2
		For Each baySupport As BaySupport In _baySupports
			With baySupport
				If (.ExcludeFrom And BaySupport.ExcludeFromTypes.AcrossView) <> BaySupport.ExcludeFromTypes.AcrossView Then
					If .SupportType = BaySupport.SupportTypes.JackRafter OrElse .SupportType = BaySupport.SupportTypes.HipRaker Then
						Dim purlinYOffset_mm As Double = (Math.Sin(.SlopeAlong_radians) * purlinConsiderationOffset_mm)
						Dim purlinMaxX_mm As Double = Math.Max(.StartCoordinates_mm.X - purlinYOffset_mm, .EndCoordinates_mm.X - purlinYOffset_mm)
						Dim purlinMinX_mm As Double = Math.Min(.StartCoordinates_mm.X - purlinYOffset_mm, .EndCoordinates_mm.X - purlinYOffset_mm)
						If purlinMinX_mm <= x_mm AndAlso purlinMaxX_mm >= x_mm Then Return baySupport
					End If
				End If
			End With
		Next
		Return Nothing
	End Function

	Public Function ExcludedPurlinBaySupportAtPointAcross(ByVal x_mm As Double) As BaySupport
		' Across-view lookup limited to supports that carry the across-view exclusion bit.
		Dim purlinConsiderationOffset_mm As Double
		purlinConsiderationOffset_mm = _parentBuildingDimensions.RoofSheetingDimension_mm + _parentBuildingDimensions.RoofRafterSectionDepth / 2
		For Each baySupport As BaySupport In _baySupports
			With baySupport
				If (.ExcludeFrom And BaySupport.ExcludeFromTypes.AcrossView) = BaySupport.ExcludeFromTypes.AcrossView Then
					If .SupportType = BaySupport.SupportTypes.JackRafter OrElse .SupportType = BaySupport.SupportTypes.HipRaker Then
						Dim purlinYOffset_mm As Double = (Math.Sin(.SlopeAlong_radians) * purlinConsiderationOffset_mm)
						Dim purlinMaxX_mm As Double = Math.Max(.StartCoordinates_mm.X - purlinYOffset_mm, .EndCoordinates_mm.X - purlinYOffset_mm)
						Dim purlinMinX_mm As Double = Math.Min(.StartCoordinates_mm.X - purlinYOffset_mm, .EndCoordinates_mm.X - purlinYOffset_mm)
						If purlinMinX_mm <= x_mm AndAlso purlinMaxX_mm >= x_mm Then Return baySupport
					End If
				End If
			End With
		Next
		Return Nothing
	End Function

End Class
