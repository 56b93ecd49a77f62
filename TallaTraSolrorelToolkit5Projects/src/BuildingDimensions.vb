' Holds the overall dimensions of a rectangular building and derives offsets, extents and a plan
' outline from them. These dimensions include the roof form and pitches, heights, rafter and
' column sections, and per-face sheeting and cladding. UpdateFrames splits the inner width into
' NumberOfFrames child frames in a BuildingDimensionsFrames collection, copies every setting into
' each frame and lays the frames end to end along Y. UpdateAndDuplicateGeneralBays then positions
' the first frame's bays and copies them to the other frames. UpdateBaySupports runs each frame's
' support update and then clamps purlin spans to the bay counts. The bay step reads each frame's
' Length_mm, Width_mm and Origin_mm, so frames should be updated before bays and supports.
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Drawing
Imports System.Xml.Serialization
Imports System.ComponentModel

Public Class BuildingDimensions

	''' <summary>
	''' Owner of these dimensions. The XmlIgnore on Parent keeps it out of serialized output, so a
	''' deserialized instance has no parent until one is assigned, either directly or through the
	''' parent-taking constructor.
	''' </summary>
	Private _parent As Object = Nothing
	<XmlIgnore()> _
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal value As Object)
			_parent = value
		End Set
	End Property

    ''' <summary>
    ''' The same converter is attached both to the enum and to the RoofType property, so a property
    ''' grid or designer converts roof values through RoofTypeConverter whichever one it inspects.
    ''' </summary>
    <TypeConverter(GetType(RoofTypeConverter))> _
    Public Enum RoofTypes
        FlatWithCurvedEaves
        DuoPitched
        Hipped
        FlatWithMansardEaves
        MonoPitched
        FlatWithParapets
        FlatWithSharpEaves
        Mansard
    End Enum
    ''' <summary>
    ''' Defaults to FlatWithSharpEaves, so a new instance reports FlatRoofType as True.
    ''' </summary>
    Private _roofType As RoofTypes = RoofTypes.FlatWithSharpEaves
    <TypeConverter(GetType(RoofTypeConverter))> _
    Public Property RoofType() As BuildingDimensions.RoofTypes
        Get
            Return _roofType
        End Get
        Set(ByVal value As BuildingDimensions.RoofTypes)
            _roofType = value
        End Set
    End Property
    ''' <summary>
    ''' True only for the four Flat... members; DuoPitched, Hipped, MonoPitched and Mansard all fall
    ''' through to False.
    ''' </summary>
    Public ReadOnly Property FlatRoofType() As Boolean
        Get
            Select Case _roofType
                Case RoofTypes.FlatWithCurvedEaves, _
                    RoofTypes.FlatWithMansardEaves, _
                    RoofTypes.FlatWithParapets, _
                    RoofTypes.FlatWithSharpEaves
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The pitch values are stored in degrees with no range check and no conversion here;
    ''' UpdateFrames copies each one unchanged onto every frame.
    ''' </summary>
    Private _roofPitch_degrees As Single = 0
	Public Property RoofPitch_degrees() As Single
		Get
			Return _roofPitch_degrees
		End Get
		Set(ByVal value As Single)
			_roofPitch_degrees = value
		End Set
	End Property
	Private _face1RoofPitch_degrees As Single = 0
	Public Property Face1RoofPitch_degrees() As Single
		Get
			Return _face1RoofPitch_degrees
		End Get
		Set(ByVal value As Single)
			_face1RoofPitch_degrees = value
		End Set
	End Property
	Private _face3RoofPitch_degrees As Single = 0
	Public Property Face3RoofPitch_degrees() As Single
		Get
			Return _face3RoofPitch_degrees
		End Get
		Set(ByVal value As Single)
			_face3RoofPitch_degrees = value
		End Set
	End Property
	Private _hippedRoofPitch_degrees As Single = 0
	Public Property HippedRoofPitch_degrees() As Single
		Get
			Return _hippedRoofPitch_degrees
		End Get
		Set(ByVal value As Single)
			_hippedRoofPitch_degrees = value
		End Set
	End Property

    ''' <summary>
    ''' Parapet height, eaves radius and mansard slope are only stored here and passed on to the
    ''' frames by UpdateFrames; nothing in this class reads them otherwise.
    ''' </summary>
    Private _parapetHeight_mm As Single = 0
    Public Property ParapetHeight_mm() As Single
        Get
            Return _parapetHeight_mm
        End Get
        Set(ByVal value As Single)
            _parapetHeight_mm = value
        End Set
    End Property
    Private _eavesRadius_mm As Single = 0
    Public Property EavesRadius_mm() As Single
        Get
            Return _eavesRadius_mm
        End Get
        Set(ByVal value As Single)
            _eavesRadius_mm = value
        End Set
    End Property
    Private _mansardSlope_degrees As Single = 0
    Public Property MansardSlope_degrees() As Single
        Get
            Return _mansardSlope_degrees
        End Get
        Set(ByVal value As Single)
            _mansardSlope_degrees = value
        End Set
    End Property

    ''' <summary>
    ''' Drives the size of the frame collection in UpdateFrames. A value of 0 makes UpdateFrames
    ''' empty the collection and makes the two bay methods return at once. Changing this value has
    ''' no effect on the frames until UpdateFrames runs.
    ''' </summary>
    Private _numberOfFrames As Integer = 1
	Public Property NumberOfFrames() As Integer
		Get
			Return _numberOfFrames
		End Get
		Set(ByVal value As Integer)
			_numberOfFrames = value
		End Set
	End Property

    ''' <summary>
    ''' The X extent of the building: OverallLength_mm returns it, and UpdateFrames reduces it by
    ''' the face 2 and face 4 offsets to get each frame's length.
    ''' </summary>
    Private _lengthOfFaces1And3_mm As Single = 0
    Public Property LengthOfFaces1And3_mm() As Single
        Get
            Return _lengthOfFaces1And3_mm
        End Get
        Set(ByVal value As Single)
            _lengthOfFaces1And3_mm = value
        End Set
    End Property
    ''' <summary>
    ''' The Y extent of the building: UpdateFrames reduces it by the face 1 and face 3 offsets and
    ''' divides the result among the frames.
    ''' </summary>
    Private _lengthOfFaces2And4_mm As Single = 0
    Public Property LengthOfFaces2And4_mm() As Single
        Get
            Return _lengthOfFaces2And4_mm
        End Get
        Set(ByVal value As Single)
            _lengthOfFaces2And4_mm = value
        End Set
    End Property
	''' <summary>
	''' For example, 12500 mm gives 12.5 m.
	''' </summary>
	Public ReadOnly Property LengthOfFaces2And4_m() As Single
        Get
            Return _lengthOfFaces2And4_mm / 1000
        End Get
    End Property

    Private _apexHeight_mm As Single = 0
    Public Property ApexHeight_mm() As Single
        Get
            Return _apexHeight_mm
        End Get
        Set(ByVal value As Single)
            _apexHeight_mm = value
        End Set
    End Property
    Public ReadOnly Property ApexHeight_m() As Single
        Get
            Return _apexHeight_mm / 1000
        End Get
    End Property
    ''' <summary>
    ''' Stored as Integer, but the metre property uses VB's floating "/" operator, so 2500 mm gives
    ''' 2.5 m rather than being truncated to 2.
    ''' </summary>
    Private _roofDiagonalDimension_a_mm As Integer = 0
    Public Property RoofDiagonalDimension_a_mm() As Integer
        Get
            Return _roofDiagonalDimension_a_mm
        End Get
        Set(ByVal value As Integer)
            _roofDiagonalDimension_a_mm = value
        End Set
    End Property
    Public ReadOnly Property RoofDiagonalDimension_a_m() As Single
        Get
            Return _roofDiagonalDimension_a_mm / 1000
        End Get
    End Property
    ''' <summary>
    ''' The name and the section object are kept as a pair. The setter looks up the section again
    ''' only when the name actually changes, so assigning the current name does no lookup.
    ''' </summary>
    Private _roofRafterSectionName As String = "UB 406x140x39"
	Public Property RoofRafterSectionName() As String
		Get
			Return _roofRafterSectionName
		End Get
		Set(ByVal value As String)
			If value <> _roofRafterSectionName Then
				_roofRafterSectionName = value
				_roofRafterSection = Sections.Sections.SharedInstance.UniversalSection(_roofRafterSectionName)
			End If
		End Set
	End Property
	''' <summary>
	''' Initialised from the same literal as the name field, so the default pair agrees before any
	''' setter runs.
	''' </summary>
	Private _roofRafterSection As UniversalSection = Sections.Sections.SharedInstance.UniversalSection("UB 406x140x39")
    Public ReadOnly Property RoofRafterSection() As UniversalSection
        Get
            Return _roofRafterSection
        End Get
    End Property
    ''' <summary>
    ''' If the lookup gave Nothing, the depth is reported as 0, so OffsetFromRoof_mm then counts
    ''' only cladding and sheeting.
    ''' </summary>
    Public ReadOnly Property RoofRafterSectionDepth() As Double
        Get
            If _roofRafterSection Is Nothing Then
                ' don't throw exception - NullReferenceException...
                Return 0
            Else
                Return _roofRafterSection.SectionDepth_mm
            End If
        End Get
    End Property
    ''' <summary>
    ''' The roof and wall sheeting defaults (211) and cladding defaults (80) feed directly into
    ''' OffsetFromRoof_mm and the four face offsets.
    ''' </summary>
    Private _roofSheetingDimension_mm As Single = 211
    Public Property RoofSheetingDimension_mm() As Single
        Get
            Return _roofSheetingDimension_mm
        End Get
        Set(ByVal value As Single)
            _roofSheetingDimension_mm = value
        End Set
    End Property
    Private _roofCladdingThickness_mm As Single = 80
    Public Property RoofCladdingThickness_mm() As Single
        Get
            Return _roofCladdingThickness_mm
        End Get
        Set(ByVal value As Single)
            _roofCladdingThickness_mm = value
        End Set
    End Property
    ''' <summary>
    ''' Gable, wall and apex heights together determine OverallHeight_mm and HighestDimension_mm.
    ''' </summary>
    Private _gableHeight_mm As Single = 0
    Public Property GableHeight_mm() As Single
        Get
            Return _gableHeight_mm
        End Get
        Set(ByVal value As Single)
            _gableHeight_mm = value
        End Set
    End Property
    Private _wallHeight_mm As Single = 0
    Public Property WallHeight_mm() As Single
        Get
            Return _wallHeight_mm
        End Get
        Set(ByVal value As Single)
            _wallHeight_mm = value
        End Set
    End Property
    ''' <summary>
    ''' The depth of this outer column section is used by all four OffsetFromFace properties, so
    ''' changing this name moves every frame boundary on the next UpdateFrames.
    ''' </summary>
    Private _outerWallColumnSectionName As String = "UB 533x210x82"
    Public Property OuterWallColumnSectionName() As String
		Get
			Return _outerWallColumnSectionName
		End Get
		Set(ByVal value As String)
			If Not value = _outerWallColumnSectionName Then
				_outerWallColumnSectionName = value
				' must always exist...
				_outerWallColumnSection = Sections.Sections.SharedInstance.UniversalSection(_outerWallColumnSectionName)
			End If
		End Set
	End Property
	Private _outerWallColumnSection As UniversalSection = Sections.Sections.SharedInstance.UniversalSection("UB 533x210x82")
	Public ReadOnly Property OuterWallColumnSection() As UniversalSection
		Get
			Return _outerWallColumnSection
		End Get
	End Property
	Public ReadOnly Property OuterWallColumnSectionDepth() As Single
		Get
			If _outerWallColumnSection Is Nothing Then
				' don't throw exception - NullReferenceException...
				Return 0
			Else
				Return _outerWallColumnSection.SectionDepth_mm
			End If
		End Get
	End Property
	''' <summary>
	''' Passed on to the frames by UpdateFrames; none of the offsets in this class use the inner
	''' column depth.
	''' </summary>
	Private _innerWallColumnSectionName As String = "UB 533x210x82"
	Public Property InnerWallColumnSectionName() As String
		Get
			Return _innerWallColumnSectionName
		End Get
		Set(ByVal value As String)
			If Not value = _innerWallColumnSectionName Then
				_innerWallColumnSectionName = value
				' must always exist...
				_innerWallColumnSection = Sections.Sections.SharedInstance.UniversalSection(_innerWallColumnSectionName)
			End If
		End Set
	End Property
    Private _innerWallColumnSection As UniversalSection = Sections.Sections.SharedInstance.UniversalSection("UB 533x210x82")
    Public ReadOnly Property InnerWallColumnSection() As UniversalSection
        Get
            Return _innerWallColumnSection
        End Get
    End Property
	Public ReadOnly Property InnerWallColumnSectionDepth() As Single
		Get
			If _innerWallColumnSection Is Nothing Then
				' don't throw exception - NullReferenceException...
				Return 0
			Else
				Return _innerWallColumnSection.SectionDepth_mm
			End If
		End Get
	End Property

	''' <summary>
	''' Faces 1 and 3 reduce the frame width and faces 2 and 4 reduce the frame length in
	''' UpdateFrames, through their OffsetFromFace values.
	''' </summary>
	Private _wallFace1SheetingDimension_mm As Single = 211
	Public Property WallFace1SheetingDimension_mm() As Single
		Get
			Return _wallFace1SheetingDimension_mm
		End Get
		Set(ByVal value As Single)
			_wallFace1SheetingDimension_mm = value
		End Set
	End Property
	Private _wallFace1CladdingThickness_mm As Single = 80
	Public Property WallFace1CladdingThickness_mm() As Single
		Get
			Return _wallFace1CladdingThickness_mm
		End Get
		Set(ByVal value As Single)
			_wallFace1CladdingThickness_mm = value
		End Set
	End Property
	''' <summary>
	''' The eaves beam offsets, like the internal one below, are only stored here and copied onto
	''' each frame.
	''' </summary>
	Private _wallFace1EavesBeamOffset_mm As Single = 0
	Public Property WallFace1EavesBeamOffset_mm() As Single
		Get
			Return _wallFace1EavesBeamOffset_mm
		End Get
		Set(ByVal value As Single)
			_wallFace1EavesBeamOffset_mm = value
		End Set
	End Property
	Private _wallFace2SheetingDimension_mm As Single = 211
	Public Property WallFace2SheetingDimension_mm() As Single
		Get
			Return _wallFace2SheetingDimension_mm
		End Get
		Set(ByVal value As Single)
			_wallFace2SheetingDimension_mm = value
		End Set
	End Property
	Private _wallFace2CladdingThickness_mm As Single = 80
	Public Property WallFace2CladdingThickness_mm() As Single
		Get
			Return _wallFace2CladdingThickness_mm
		End Get
		Set(ByVal value As Single)
			_wallFace2CladdingThickness_mm = value
		End Set
	End Property
	Private _wallFace2EavesBeamOffset_mm As Single = 0
	Public Property WallFace2EavesBeamOffset_mm() As Single
		Get
			Return _wallFace2EavesBeamOffset_mm
		End Get
		Set(ByVal value As Single)
			_wallFace2EavesBeamOffset_mm = value
		End Set
	End Property
	Private _wallFace3SheetingDimension_mm As Single = 211
	Public Property WallFace3SheetingDimension_mm() As Single
		Get
			Return _wallFace3SheetingDimension_mm
		End Get
		Set(ByVal value As Single)
			_wallFace3SheetingDimension_mm = value
		End Set
	End Property
	Private _wallFace3CladdingThickness_mm As Single = 80
	Public Property WallFace3CladdingThickness_mm() As Single
		Get
			Return _wallFace3CladdingThickness_mm
		End Get
		Set(ByVal value As Single)
			_wallFace3CladdingThickness_mm = value
		End Set
	End Property
	Private _wallFace3EavesBeamOffset_mm As Single = 0
	Public Property WallFace3EavesBeamOffset_mm() As Single
		Get
			Return _wallFace3EavesBeamOffset_mm
		End Get
		Set(ByVal value As Single)
			_wallFace3EavesBeamOffset_mm = value
		End Set
	End Property
	Private _wallFace4SheetingDimension_mm As Single = 211
	Public Property WallFace4SheetingDimension_mm() As Single
		Get
			Return _wallFace4SheetingDimension_mm
		End Get
		Set(ByVal value As Single)
			_wallFace4SheetingDimension_mm = value
		End Set
	End Property
	Private _wallFace4CladdingThickness_mm As Single = 80
	Public Property WallFace4CladdingThickness_mm() As Single
		Get
			Return _wallFace4CladdingThickness_mm
		End Get
		Set(ByVal value As Single)
			_wallFace4CladdingThickness_mm = value
		End Set
	End Property
	Private _wallFace4EavesBeamOffset_mm As Single = 0
	Public Property WallFace4EavesBeamOffset_mm() As Single
		Get
			Return _wallFace4EavesBeamOffset_mm
		End Get
		Set(ByVal value As Single)
			_wallFace4EavesBeamOffset_mm = value
		End Set
	End Property
	Private _internalEavesBeamOffset_mm As Single = 0
	Public Property InternalEavesBeamOffset_mm() As Single
		Get
			Return _internalEavesBeamOffset_mm
		End Get
		Set(ByVal value As Single)
			_internalEavesBeamOffset_mm = value
		End Set
	End Property
	''' <summary>
	''' Stored as given and copied to the frames; nothing in this class computes it.
	''' </summary>
	Private _internalVolumeOfBuilding_m3 As Double = 0
	Public Property InternalVolumeOfBuilding_m3() As Double
		Get
			Return _internalVolumeOfBuilding_m3
		End Get
		Set(ByVal value As Double)
			_internalVolumeOfBuilding_m3 = value
		End Set
	End Property
	Public Enum StructureTypes
		EnclosedBuilding
		OpenBuilding
	End Enum
	Private _typeOfStructure As StructureTypes = StructureTypes.EnclosedBuilding
	Public Property TypeOfStructure() As StructureTypes
		Get
			Return _typeOfStructure
		End Get
		Set(ByVal value As StructureTypes)
			_typeOfStructure = value
		End Set
	End Property

    ''' <summary>
    ''' Simply aliases the faces 1 and 3 length; OverallWidth_mm likewise aliases the faces 2 and 4
    ''' length.
    ''' </summary>
    Public ReadOnly Property OverallLength_mm() As Single
        Get
            Return _lengthOfFaces1And3_mm
        End Get
    End Property
	Public ReadOnly Property OverallLength_m() As Single
		Get
			Return OverallLength_mm / 1000
		End Get
	End Property
	Public ReadOnly Property OverallWidth_mm() As Single
		Get
			Return _lengthOfFaces2And4_mm
		End Get
	End Property
	Public ReadOnly Property OverallWidth_m() As Single
		Get
			Return OverallWidth_mm / 1000
		End Get
	End Property
	''' <summary>
	''' The tallest of apex, wall and gable height; for example, apex 7500, wall 6000 and gable 0
	''' give 7500.
	''' </summary>
	Public ReadOnly Property OverallHeight_mm() As Single
		Get
			Dim h As Single = Math.Max(_apexHeight_mm, _wallHeight_mm)
			Return Math.Max(h, _gableHeight_mm)
		End Get
	End Property
	Public ReadOnly Property OverallHeight_m() As Single
		Get
			Return OverallHeight_mm / 1000
		End Get
	End Property
	''' <summary>
	''' Computed exactly as OverallHeight_mm, so keep the two in step if either changes.
	''' </summary>
	Public ReadOnly Property HighestDimension_mm() As Single
		Get
			Dim h As Single = Math.Max(_apexHeight_mm, _wallHeight_mm)
			Return Math.Max(h, _gableHeight_mm)
		End Get
	End Property
	Public ReadOnly Property HighestDimension_m() As Single
		Get
			Return HighestDimension_mm / 1000
		End Get
	End Property

	''' <summary>
	''' Rises from the roof by cladding plus sheeting plus half the rafter depth; with the defaults
	''' and a depth of 400, that is 80 + 211 + 200 = 491.
	''' </summary>
	Public ReadOnly Property OffsetFromRoof_mm() As Double
		Get
            Return _roofCladdingThickness_mm + _roofSheetingDimension_mm + (RoofRafterSectionDepth / 2)
		End Get
	End Property
	''' <summary>
	''' OffsetFromFace() returns the offset in the Y axis (if longitudinal) 
	'''  or the X axis if transverse away from face 1-2 by 1/2 the inside depth of the column.
	''' </summary>
	Public ReadOnly Property OffsetFromFace1_mm() As Single
		Get
			' With a column depth of 500 and the default sheeting and cladding, this gives 250 +
			' 211 + 80 = 541.
			Return (OuterWallColumnSectionDepth / 2) + _wallFace1SheetingDimension_mm + _wallFace1CladdingThickness_mm
		End Get
	End Property
	Public ReadOnly Property OffsetFromFace2_mm() As Single
		Get
			Return (OuterWallColumnSectionDepth / 2) + _wallFace2SheetingDimension_mm + _wallFace2CladdingThickness_mm
		End Get
	End Property
	Public ReadOnly Property OffsetFromFace3_mm() As Single
		Get
			Return (OuterWallColumnSectionDepth / 2) + _wallFace3SheetingDimension_mm + _wallFace3CladdingThickness_mm
		End Get
	End Property
	Public ReadOnly Property OffsetFromFace4_mm() As Single
		Get
			Return (OuterWallColumnSectionDepth / 2) + _wallFace4SheetingDimension_mm + _wallFace4CladdingThickness_mm
		End Get
	End Property
    ''' <summary>
    ''' Assigns to the property name, used as its return variable, and returns a fresh zero point on
    ''' every call.
    ''' </summary>
    Public ReadOnly Property Origin_mm() As TallaTra.Drawing.Point3DF
        Get
            Origin_mm = New Point3DF(0, 0, 0)
            Return Origin_mm
        End Get
    End Property
	''' <summary>
	''' Shifted back by the face 4 offset in X and the face 3 offset in Y, so it coincides with the
	''' first corner of PlanToPolygon2DF, while frame coordinates start at zero.
	''' </summary>
	Public ReadOnly Property OverallOrigin_mm() As Point3DF
		Get
			Return New Point3DF(-OffsetFromFace4_mm, -OffsetFromFace3_mm, 0)
		End Get
	End Property
	''' <summary>
	''' The setter marks the incoming collection as owned by this instance before storing it, so a
	''' Nothing value fails on the Parent assignment.
	''' </summary>
	Private _buildingDimensionsFrames As BuildingDimensionsFrames
	Public Property BuildingDimensionsFrames() As BuildingDimensionsFrames
		Get
			Return _buildingDimensionsFrames
		End Get
		Set(ByVal Value As BuildingDimensionsFrames)
			Value.Parent = Me
            _buildingDimensionsFrames = Value
		End Set
	End Property

    ''' <summary>
    ''' This is a convenience property used mainly when Building Dimensions and Building Bays are to be shared.  It returns
    ''' and shares the Building Bays applicable to the first building dimensions frame (i.e. it hides the array for the general
    ''' BDBs and sharing in cases where there is only one building dimensions frame (no gable frames).
    ''' </summary>
    ''' <value>The general (i.e. non gable bay) BuildingBays that the BDF in question is connected to</value>
    ''' <returns>The general (i.e. non gable bay) BuildingBays that the BDF in question is connected to</returns>
    <XmlIgnore()> _
    Public Property BuildingBays() As BuildingBays
        Get
            ' Delegates to the first frame, so the collection needs at least one frame for this
            ' property to work.
            Return _buildingDimensionsFrames(0).BuildingBays
        End Get
        Set(ByVal value As BuildingBays)
            _buildingDimensionsFrames(0).BuildingBays = value
        End Set
    End Property

	''' <summary>
	''' Uses only the first frame. Within l of either end, the height is tan(pitch) times the
	''' distance to the nearer end; elsewhere it is the full slope height. With a pitch of 45
	''' degrees (tan = 1), l = 3000 and a length of 20000, x = 1000 and x = 19000 both give 1000,
	''' while x = 10000 gives HippedRoofHeightOfSlope_mm.
	''' </summary>
	Public Function HipZIntersectFromX_mm(ByVal x As Double) As Double
		Dim bdf As BuildingDimensionsFrame = _buildingDimensionsFrames(0)
		Dim l As Double = bdf.HippedRoofSlopeDistanceAlongOnPlan_mm
		If x < l Then
			Return Math.Tan(bdf.HippedRoofPitch_radians) * x
		ElseIf x > bdf.Length_mm - l Then
			Dim w As Double = bdf.Length_mm - x
			Return Math.Tan(bdf.HippedRoofPitch_radians) * w
		End If
		' Also reached when x equals l or equals Length_mm - l exactly, because both tests are
		' strict.
		Return bdf.HippedRoofHeightOfSlope_mm
	End Function

	''' <summary>
	''' Builds the outer plan rectangle starting at (-face4 offset, -face3 offset). Its corners run
	''' up the Y side, across X, then back down, spanning LengthOfFaces1And3 in X and
	''' LengthOfFaces2And4 in Y.
	''' </summary>
	Public ReadOnly Property PlanToPolygon2DF() As Polygon2DF
		Get
			Dim p1 As Single = CSng(OffsetFromFace3_mm)
			Dim p2 As Single = CSng(OffsetFromFace4_mm)
			Return New Polygon2DF( _
				New System.Drawing.PointF() _
				{ _
					New System.Drawing.PointF(-p2, -p1), _
					New System.Drawing.PointF(-p2, -p1 + _lengthOfFaces2And4_mm), _
					New System.Drawing.PointF(-p2 + _lengthOfFaces1And3_mm, -p1 + _lengthOfFaces2And4_mm), _
					New System.Drawing.PointF(-p2 + _lengthOfFaces1And3_mm, -p1) _
				} _
			)
		End Get
	End Property

	''' <summary>
	''' Assigns through the property rather than the field, so the new collection gets this instance
	''' as its parent.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Me.BuildingDimensionsFrames = New BuildingDimensionsFrames
	End Sub
	''' <summary>
	''' Me.New() runs first so the collection exists. The frames are then built from whatever the
	''' fields hold at this point, which are their defaults.
	''' </summary>
	Public Sub New(ByVal parent As Object)
		Me.New()
		Me._parent = parent
		' update all the child frames with the data...
		' we should probably only do this if they appear after the parent...
		UpdateFrames()
	End Sub
	''' <summary>
	''' Resizes the collection, then fills each frame. Each frame gets the full inner length and an
	''' even share of the inner width, placed at X 0 and at a Y that accumulates frame by frame.
	''' </summary>
	Public Sub UpdateFrames()
		With _buildingDimensionsFrames
			.Resize(_numberOfFrames)
			' The collection has already been resized to empty here, so with zero frames the
			' collection is left empty rather than stale.
			If _numberOfFrames = 0 Then Exit Sub
			Dim bdf As BuildingDimensionsFrame
			' need to deduct 1/2 of the column depth so we are content that the 
			' end bdfs will always butt up against column sized gables...
			Dim colOffset1 As Single = Me.OffsetFromFace1_mm
			Dim colOffset2 As Single = Me.OffsetFromFace2_mm
			Dim colOffset3 As Single = Me.OffsetFromFace3_mm
			Dim colOffset4 As Single = Me.OffsetFromFace4_mm
			' For example, with faces 1 and 3 at 30000, faces 2 and 4 at 20000 and all offsets
			' 541, length is 28918 and width is 18918.
			Dim length As Single = _lengthOfFaces1And3_mm - (colOffset2 + colOffset4)
			Dim width As Single = _lengthOfFaces2And4_mm - (colOffset1 + colOffset3)
			' Continuing the example, three frames give w = 6306 in Single arithmetic.
			Dim w As Single = width / _numberOfFrames
			Dim y As Single = 0
			' Covers every frame except the last. With one frame, the loop does not run and that
			' frame takes the whole width at y = 0.
			For c As Integer = 1 To _numberOfFrames - 1
				bdf = .Item(c - 1)
				' This list of copied settings is repeated for the last frame below, so any new
				' setting must be added to both blocks.
				With bdf
					.RoofType = _roofType
					.RoofPitch_degrees = _roofPitch_degrees
					.Face1RoofPitch_degrees = _face1RoofPitch_degrees
					.Face3RoofPitch_degrees = _face3RoofPitch_degrees
					.HippedRoofPitch_degrees = _hippedRoofPitch_degrees
					.ParapetHeight_mm = _parapetHeight_mm
					.EavesRadius_mm = _eavesRadius_mm
					.MansardSlope_degrees = _mansardSlope_degrees
					.NumberOfFrames = _numberOfFrames
					.ApexHeight_mm = _apexHeight_mm
					.RoofDiagonalDimension_a_mm = _roofDiagonalDimension_a_mm
					.RoofRafterSectionName = _roofRafterSectionName
                    .RoofSheetingDimension_mm = _roofSheetingDimension_mm
                    .RoofCladdingThickness_mm = _roofCladdingThickness_mm
                    .GableHeight_mm = _gableHeight_mm
                    .WallHeight_mm = _wallHeight_mm
					.OuterWallColumnSectionName = _outerWallColumnSectionName
					.InnerWallColumnSectionName = _innerWallColumnSectionName
					.WallFace1SheetingDimension_mm = _wallFace1SheetingDimension_mm
					.WallFace1CladdingThickness_mm = _wallFace1CladdingThickness_mm
					.WallFace1EavesBeamOffset_mm = _wallFace1EavesBeamOffset_mm
					.WallFace2SheetingDimension_mm = _wallFace2SheetingDimension_mm
					.WallFace2CladdingThickness_mm = _wallFace2CladdingThickness_mm
					.WallFace2EavesBeamOffset_mm = _wallFace2EavesBeamOffset_mm
					.WallFace3SheetingDimension_mm = _wallFace3SheetingDimension_mm
					.WallFace3CladdingThickness_mm = _wallFace3CladdingThickness_mm
					.WallFace3EavesBeamOffset_mm = _wallFace3EavesBeamOffset_mm
					.WallFace4SheetingDimension_mm = _wallFace4SheetingDimension_mm
					.WallFace4CladdingThickness_mm = _wallFace4CladdingThickness_mm
					.WallFace4EavesBeamOffset_mm = _wallFace4EavesBeamOffset_mm
					.InternalEavesBeamOffset_mm = _internalEavesBeamOffset_mm
					.InternalVolumeOfBuilding_m3 = _internalVolumeOfBuilding_m3
					.TypeOfStructure = _typeOfStructure
					' stable
					.Length_mm = length
					.Width_mm = w
					.Origin_mm = New Point3DF(0, y, 0)
                    ' Advances by the width read back from the frame, so the next frame starts
                    ' where this one ends: 0, 6306, 12612 in the example.
                    y += .Width_mm
				End With
			Next
			' last bdf width will be bigger than others because of centreing (only on the num of center frames)
			bdf = .Item(_numberOfFrames - 1)
			With bdf
				.RoofType = _roofType
				.RoofPitch_degrees = _roofPitch_degrees
				.Face1RoofPitch_degrees = _face1RoofPitch_degrees
				.Face3RoofPitch_degrees = _face3RoofPitch_degrees
				.HippedRoofPitch_degrees = _hippedRoofPitch_degrees
				.ParapetHeight_mm = _parapetHeight_mm
				.EavesRadius_mm = _eavesRadius_mm
				.MansardSlope_degrees = _mansardSlope_degrees
				.NumberOfFrames = _numberOfFrames
				.ApexHeight_mm = _apexHeight_mm
				.RoofDiagonalDimension_a_mm = _roofDiagonalDimension_a_mm
				.RoofRafterSectionName = _roofRafterSectionName
                .RoofSheetingDimension_mm = _roofSheetingDimension_mm
                .RoofCladdingThickness_mm = _roofCladdingThickness_mm
                .GableHeight_mm = _gableHeight_mm
                .WallHeight_mm = _wallHeight_mm
				.OuterWallColumnSectionName = _outerWallColumnSectionName
				.InnerWallColumnSectionName = _innerWallColumnSectionName
				.WallFace1SheetingDimension_mm = _wallFace1SheetingDimension_mm
				.WallFace1CladdingThickness_mm = _wallFace1CladdingThickness_mm
				.WallFace1EavesBeamOffset_mm = _wallFace1EavesBeamOffset_mm
				.WallFace2SheetingDimension_mm = _wallFace2SheetingDimension_mm
				.WallFace2CladdingThickness_mm = _wallFace2CladdingThickness_mm
				.WallFace2EavesBeamOffset_mm = _wallFace2EavesBeamOffset_mm
				.WallFace3SheetingDimension_mm = _wallFace3SheetingDimension_mm
				.WallFace3CladdingThickness_mm = _wallFace3CladdingThickness_mm
				.WallFace3EavesBeamOffset_mm = _wallFace3EavesBeamOffset_mm
				.WallFace4SheetingDimension_mm = _wallFace4SheetingDimension_mm
				.WallFace4CladdingThickness_mm = _wallFace4CladdingThickness_mm
				.WallFace4EavesBeamOffset_mm = _wallFace4EavesBeamOffset_mm
				.InternalEavesBeamOffset_mm = _internalEavesBeamOffset_mm
				.InternalVolumeOfBuilding_m3 = _internalVolumeOfBuilding_m3
				.TypeOfStructure = _typeOfStructure
				' stable
				.Length_mm = length
				.Width_mm = 0 ' required to allow any width to be set...
				' The last frame's width is the inner width minus the collection's
				' SumOfFrameWidth_mm, so it absorbs any shortfall from dividing unevenly.
				.Width_mm = width - _buildingDimensionsFrames.SumOfFrameWidth_mm()
                .Origin_mm = New Point3DF(0, y, 0)
			End With
		End With
	End Sub

	''' <summary>
	''' Lays out the first frame's bays from their existing sizes, then gives every other frame the
	''' same bay counts and sizes at its own position.
	''' </summary>
	Public Sub UpdateAndDuplicateGeneralBays()

		If _numberOfFrames = 0 Then Exit Sub

        ' must do first frame first...
        Dim bdf As BuildingDimensionsFrame = _buildingDimensionsFrames(0)

        ' The counts come from the first frame only, and every other frame is forced to match
        ' them.
        Dim nab As Integer = bdf.BuildingBays.NumberOfBaysAlongTheBuilding
        Dim nbh As Integer = bdf.BuildingBays.NumberOfBaysAcrossTheBuilding
        Dim abs As Bays = bdf.BuildingBays.AlongTheBuildingBays
        Dim bhs As Bays = bdf.BuildingBays.AcrossTheBuildingBays

        ' The bay collections are resized before any are indexed, so the loops below can address
        ' indices 0 to nab - 1 and 0 to nbh - 1.
        abs.Resize(nab)
        bhs.Resize(nbh)

        Dim pab As Bay

        ' Origins step along X by each bay's size. Bays of 6000, 6000 and 5000 followed by a last
        ' bay give X origins 0, 6000, 12000 and 17000, all at the frame's Y.
        If nab <> 0 Then
            Dim bLen As Single = bdf.Length_mm
            Dim oy As Single = bdf.Origin_mm.Y
            Dim p As Single = 0
            For pa As Integer = 1 To nab - 1
                pab = abs(pa - 1)
                With pab
                    .BayOrigin_mm = New Point3DF(p, oy, 0)
                    p += .BaySize_mm
                End With
            Next
            ' As with the last frame, the last bay's size is zeroed and then set to the frame
            ' length minus SumOfBaySize_mm, so that bay fills what remains.
            With abs(nab - 1)
                .BayOrigin_mm = New Point3DF(p, oy, 0)
                .BaySize_mm = 0
                .BaySize_mm = bLen - abs.SumOfBaySize_mm()
            End With
        End If

        ' Across-bay Y origins start at 0 rather than at the frame's Y. This matches the first
        ' frame, whose origin Y is set to 0 by UpdateFrames, and the copies below add their own
        ' frame Y.
        If nbh <> 0 Then
            Dim bha As Single = bdf.Width_mm
            Dim obx As Single = bdf.Origin_mm.X
            Dim hp As Single = 0
            For ph As Integer = 1 To nbh - 1
                pab = bhs(ph - 1)
                With pab
                    .BayOrigin_mm = New Point3DF(obx, hp, 0)
                    hp += .BaySize_mm
                End With
            Next
            With bhs(nbh - 1)
                .BayOrigin_mm = New Point3DF(obx, hp, 0)
                .BaySize_mm = 0
                .BaySize_mm = bha - bhs.SumOfBaySize_mm()
            End With
        End If

        ' now do the rest...
        Dim ram As Bay
        ' Iterates the actual collection count, reusing the first frame's layout for each
        ' remaining frame.
        For c As Integer = 1 To _buildingDimensionsFrames.Count - 1

            bdf = _buildingDimensionsFrames(c)

            Dim rabs As Bays = bdf.BuildingBays.AlongTheBuildingBays
            Dim rbhs As Bays = bdf.BuildingBays.AcrossTheBuildingBays

            rabs.Resize(nab)
            rbhs.Resize(nbh)

            Dim oy As Single = bdf.Origin_mm.Y

            For pa As Integer = 0 To nab - 1
                pab = abs(pa)
                ram = rabs(pa)
                With ram
                    ' Keeps the first frame's X positions and sizes but places the bays at this
                    ' frame's own Y.
                    .BayOrigin_mm = New Point3DF(pab.BayOrigin_mm.X, oy, 0)
                    .BaySize_mm = pab.BaySize_mm
                End With
            Next

            ' The count is written after the bays are copied, so the bay collection and its count
            ' agree once the loop ends.
            bdf.BuildingBays.NumberOfBaysAlongTheBuilding = nab

            Dim ox As Single = bdf.Origin_mm.X

            For pb As Integer = 0 To nbh - 1
                pab = bhs(pb)
                ram = rbhs(pb)
                With ram
                    ' Offsets the first frame's within-frame Y by this frame's origin Y; with
                    ' frame widths of 6306, an across bay at Y 2000 in the first frame lands at
                    ' 8306 in the second.
                    .BayOrigin_mm = New Point3DF(ox, bdf.Origin_mm.Y + pab.BayOrigin_mm.Y, 0)
                    .BaySize_mm = pab.BaySize_mm
                End With
            Next
            bdf.BuildingBays.NumberOfBaysAcrossTheBuilding = nbh

        Next

	End Sub

    ''' <summary>
    ''' Calls UpdateBaySupports() for all Building Dimensions Frames and Bays in this BuildingDimensions
    ''' </summary>
    Public Sub UpdateBaySupports()

        ' Tests the field rather than the collection count, so it matches UpdateFrames only if
        ' that ran after the last change to NumberOfFrames.
        If _numberOfFrames = 0 Then Exit Sub

        Dim pbdf As BuildingDimensionsFrame
        Dim lb As Boolean = False
        For i As Integer = 0 To _buildingDimensionsFrames.Count - 1
            pbdf = _buildingDimensionsFrames(i)
            ' Only the last frame in the collection is told it is last, through the Boolean passed
            ' to its UpdateBaySupports.
            If i = _buildingDimensionsFrames.Count - 1 Then
                lb = True
            End If
            pbdf.UpdateBaySupports(lb)
        Next

        ' rationalise...
        Dim nb As Integer
        Dim pa As Bay
        Dim ps As BayPurlin
        ' After the supports update, each purlin is trimmed to the bays that exist in its
        ' direction, and its position is then recomputed.
        For Each f As BuildingDimensionsFrame In _buildingDimensionsFrames
            nb = f.BuildingBays.NumberOfBaysAlongTheBuilding
            For Each pa In f.BuildingBays.AlongTheBuildingBays
                For Each ps In pa.BayPurlins
                    ' Trims spans that would run past the last bay; for example, with nb = 5, a
                    ' start index of 3 and 4 spans, the span count becomes 2.
                    If ps.StartBayIndex + ps.NumberOfBaySpans > nb Then
                        ps.NumberOfBaySpans = nb - ps.StartBayIndex
                    End If
                    ' A purlin on the last bay index (nb - 1) is reduced from double span to
                    ' single span, since no bay follows it.
                    If ps.BayIndex = nb - 1 AndAlso ps.SpanType = BayPurlin.SpanTypes.DoubleSpan Then
                        ps.SpanType = BayPurlin.SpanTypes.SingleSpan
                    End If
                    ' Runs after the clamping above, so the recomputed position reflects the
                    ' adjusted span count and span type.
                    ps.UpdatePositionAlong()
                Next
            Next
            nb = f.BuildingBays.NumberOfBaysAcrossTheBuilding
            For Each pa In f.BuildingBays.AcrossTheBuildingBays
                For Each ps In pa.BayPurlins
                    If ps.StartBayIndex + ps.NumberOfBaySpans > nb Then
                        ps.NumberOfBaySpans = nb - ps.StartBayIndex
                    End If
                    If ps.BayIndex = nb - 1 AndAlso ps.SpanType = BayPurlin.SpanTypes.DoubleSpan Then
                        ps.SpanType = BayPurlin.SpanTypes.SingleSpan
                    End If
                    ps.UpdatePositionAcross()
                Next
            Next
        Next

    End Sub
End Class
