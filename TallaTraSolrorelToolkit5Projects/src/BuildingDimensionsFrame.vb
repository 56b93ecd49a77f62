' Models one frame of a building: it holds roof, wall, cladding and column-section settings,
' derives cladding offsets and overall sizes from them, builds plan and section outlines as
' Polygon2DF shapes, and works out rafter seat heights that it hands to its BuildingBays. A frame
' sits in a BuildingDimensionsFrames collection, whose own parent is a BuildingDimensions.
' UpdateParentDependentProperties reads the frame's position in that collection and from it
' decides which side walls are outer walls and which column section each side uses. Face lengths,
' HighestDimension_mm, the section outlines and UpdateBaySupports read wall height, pitches and
' offsets from the parent BuildingDimensions, so the parent chain must be set before they are
' called. Column sections are looked up by name from Sections.Sections.SharedInstance and cached
' in fields.
Option Explicit On
Option Strict On

Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Sections

Public Class BuildingDimensionsFrame

#Region "Declarations"
    ''' <summary>
    ''' Set through Parent, or directly by the one-argument constructor;
    ''' UpdateParentDependentProperties casts it to BuildingDimensionsFrames.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Typed copy of _parent, filled by UpdateParentDependentProperties; Index reads it, so Index
    ''' cannot work until that has run.
    ''' </summary>
    Dim _parentFrames As BuildingDimensionsFrames
    ''' <summary>
    ''' The BuildingDimensions above the frames collection, filled only when the collection itself
    ''' has a parent. Face lengths, HighestDimension_mm, both section outlines and UpdateBaySupports
    ''' read heights, pitches and offsets from it.
    ''' </summary>
    Dim _parentBuildingDimensions As BuildingDimensions

    ''' <summary>
    ''' Changing this through RoofType also resets the across-building bay count on _buildingBays.
    ''' </summary>
    Private _roofType As BuildingDimensions.RoofTypes = BuildingDimensions.RoofTypes.FlatWithSharpEaves
    Private _roofPitch_degrees As Single = 0
    Private _face1RoofPitch_degrees As Single = 0
    Private _face3RoofPitch_degrees As Single = 0
    Private _hippedRoofPitch_degrees As Single = 0
    Private _parapetHeight_mm As Single = 0
    Private _eavesRadius_mm As Single = 0
    Private _mansardSlope_degrees As Single = 0
    ''' <summary>
    ''' Compared with _frameNumber to tell the first, last and only frame apart; it is set by the
    ''' caller and is not read from the parent collection.
    ''' </summary>
    Private _numberOfFrames As Integer = 1
    Private _apexHeight_mm As Single = 0
    Private _roofDiagonalDimension_a_mm As Integer = 0
    ''' <summary>
    ''' Only a starting value; UpdateBaySupports takes the rafter section name and depth from the
    ''' parent BuildingDimensions instead.
    ''' </summary>
    Private _roofRafterSectionName As String = "UB 406x140x39"
    Private _roofSheetingDimension_mm As Single = 211
    Private _roofCladdingThickness_mm As Single = 80
    Private _gableHeight_mm As Single = 0
    Private _wallHeight_mm As Single = 0

    Private _outerWallColumnSectionName As String = "UB 533x210x82"
    Private _innerWallColumnSectionName As String = "UB 533x210x82"

    ''' <summary>
    ''' Each face's sheeting and cladding values are summed with half the outer column depth in the
    ''' matching OffsetFromFace property.
    ''' </summary>
    Private _wallFace1SheetingDimension_mm As Single = 211
    Private _wallFace1CladdingThickness_mm As Single = 80
    Private _wallFace1EavesBeamOffset_mm As Single = 0
    Private _wallFace2SheetingDimension_mm As Single = 211
    Private _wallFace2CladdingThickness_mm As Single = 80
    Private _wallFace2EavesBeamOffset_mm As Single = 0
    Private _wallFace3SheetingDimension_mm As Single = 211
    Private _wallFace3CladdingThickness_mm As Single = 80
    Private _wallFace3EavesBeamOffset_mm As Single = 0
    Private _wallFace4SheetingDimension_mm As Single = 211
    Private _wallFace4CladdingThickness_mm As Single = 80
    Private _wallFace4EavesBeamOffset_mm As Single = 0
    Private _internalEavesBeamOffset_mm As Single = 0
    Private _internalVolumeOfBuilding_m3 As Double = 0
    Private _typeOfStructure As BuildingDimensions.StructureTypes = BuildingDimensions.StructureTypes.EnclosedBuilding

    ''' <summary>
    ''' Length runs along X and width along Y, as PlanToPolygon2DF lays them out from the origin.
    ''' </summary>
    Private _length_mm As Single
    Private _width_mm As Single
    Private _Origin_mm As TallaTra.Drawing.Point3DF
    ''' <summary>
    ''' Assigned through the BuildingBays property so the bays get this frame as parent.
    ''' </summary>
    Private _buildingBays As BuildingBays

    ''' <summary>
    ''' One-based position in the parent collection, cached by UpdateParentDependentProperties; it
    ''' stays 0 until that runs.
    ''' </summary>
    Private _frameNumber As Integer = 0

    ''' <summary>
    ''' Looked up at construction with the same name as the default _outerWallColumnSectionName, so
    ''' name and cached section agree from the start; OuterWallColumnSectionName keeps them in step
    ''' afterwards.
    ''' </summary>
    Private _outerWallColumnSection As UniversalSection = Sections.Sections.SharedInstance.UniversalSection("UB 533x210x82")
    Private _innerWallColumnSection As UniversalSection = Sections.Sections.SharedInstance.UniversalSection("UB 533x210x82")
    ''' <summary>
    ''' The handed sections hold the outer or inner lookup chosen by each side's outer-wall flag.
    ''' They are refreshed only by UpdateParentDependentProperties and the handed name setters, so
    ''' setting OuterWallColumnSectionName or InnerWallColumnSectionName directly leaves them
    ''' holding the earlier section.
    ''' </summary>
    Private _leftHandWallColumnSection As UniversalSection
    Private _rightHandWallColumnSection As UniversalSection
    ''' <summary>
    ''' True when the left-hand wall, on the Face3 side at the lower Y edge, is an outer wall; it
    ''' picks that side's column section and decides whether OffsetFromFace3_mm counts cladding.
    ''' </summary>
    Private _leftHandOuterWall As Boolean
    Private _rightHandOuterWall As Boolean

#End Region

#Region "Properties"
    ''' <summary>
    ''' Excluded from XML serialization, so a deserialized frame has no parent until one is
    ''' assigned.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal value As Object)
            ' Only a different reference triggers the refresh; assigning the same parent again
            ' does nothing, so after changing NumberOfFrames or the frame's place in the
            ' collection call UpdateParentDependentProperties directly.
            If value IsNot _parent Then
                _parent = value
                UpdateParentDependentProperties()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The order of steps matters: the frame number must be known before the outer-wall flags are
    ''' worked out, and each flag before the section it selects. With no parent nothing changes and
    ''' the cached values keep their defaults. The cast throws when the parent is not a
    ''' BuildingDimensionsFrames.
    ''' </summary>
    Public Sub UpdateParentDependentProperties()
        If (_parent IsNot Nothing) Then
            _parentFrames = CType(_parent, BuildingDimensionsFrames)
            _frameNumber = GetFrameNumber()
            _leftHandOuterWall = GetLeftHandOuterWall()
            _leftHandWallColumnSection = GetLeftHandWallColumnSection()
            _rightHandOuterWall = GetRightHandOuterWall()
            _rightHandWallColumnSection = GetRightHandWallColumnSection()
            ' When the collection has no parent, _parentBuildingDimensions is left as it was.
            If (_parentFrames.Parent IsNot Nothing) Then _parentBuildingDimensions = CType(_parentFrames.Parent, BuildingDimensions)
        End If
    End Sub

    ''' <summary>
    ''' Zero-based position of this frame in the parent collection.
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Dim rv As Integer = _parentFrames.IndexOf(Me)
            ' A frame not yet in the collection reports the position it would take when appended:
            ' with three frames held and this one absent, Index is 3 and the frame number becomes
            ' 4.
            If rv = -1 Then rv = _parentFrames.Count
            Return rv
        End Get
    End Property

    Public ReadOnly Property FrameNumber() As Integer
        Get
            Return _frameNumber
        End Get
    End Property
    ''' <summary>
    ''' Turns the zero-based Index into the one-based number that the outer-wall and eaves rules
    ''' compare with 1 and _numberOfFrames.
    ''' </summary>
    Private Function GetFrameNumber() As Integer
        Return Index + 1
    End Function

    Public Property RoofType() As BuildingDimensions.RoofTypes
        Get
            Return _roofType
        End Get
        Set(ByVal value As BuildingDimensions.RoofTypes)
            ' Relies on _buildingBays having been set, which the constructor does before any
            ' caller can reach this setter.
            If value <> _roofType Then
                _roofType = value
                With _buildingBays
                    ' A hipped roof keeps any existing across-building bay count but raises 0 to
                    ' 1; every other roof type sets the count to zero.
                    If _roofType = BuildingDimensions.RoofTypes.Hipped Then
                        If .NumberOfBaysAcrossTheBuilding = 0 Then .NumberOfBaysAcrossTheBuilding = 1
                    Else
                        .NumberOfBaysAcrossTheBuilding = 0
                    End If
                End With
            End If
        End Set
    End Property

    ''' <summary>
    ''' True for the four flat variants; MonoPitched, DuoPitched and Hipped give False.
    ''' </summary>
    Public ReadOnly Property FlatRoofType As Boolean
        Get
            Select Case _roofType
                Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, _
                  BuildingDimensions.RoofTypes.FlatWithMansardEaves, _
                  BuildingDimensions.RoofTypes.FlatWithParapets, _
                  BuildingDimensions.RoofTypes.FlatWithSharpEaves : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The frame's own pitch is read by AlongToPolygon2DF; Face1Length_mm, Face3Length_mm and
    ''' UpdateBaySupports read the parent's RoofPitch_degrees instead.
    ''' </summary>
    Public Property RoofPitch_degrees() As Single
        Get
            Return _roofPitch_degrees
        End Get
        Set(ByVal value As Single)
            _roofPitch_degrees = value
        End Set
    End Property

    ''' <summary>
    ''' Used by AlongToPolygon2DF for the far-side slope of a duo-pitched outline; Face1Length_mm
    ''' and UpdateBaySupports use the parent's Face1 pitch.
    ''' </summary>
    Public Property Face1RoofPitch_degrees() As Single
        Get
            Return _face1RoofPitch_degrees
        End Get
        Set(ByVal value As Single)
            _face1RoofPitch_degrees = value
        End Set
    End Property

    ''' <summary>
    ''' Used by AlongToPolygon2DF for the near-side slope of a duo-pitched outline.
    ''' </summary>
    Public Property Face3RoofPitch_degrees() As Single
        Get
            Return _face3RoofPitch_degrees
        End Get
        Set(ByVal value As Single)
            _face3RoofPitch_degrees = value
        End Set
    End Property

    Public Property HippedRoofPitch_degrees() As Single
        Get
            Return _hippedRoofPitch_degrees
        End Get
        Set(ByVal value As Single)
            _hippedRoofPitch_degrees = value
        End Set
    End Property
    ''' <summary>
    ''' Multiplies by the constant π/180, so a pitch of 30 degrees gives about 0.5236 radians.
    ''' </summary>
    Public ReadOnly Property HippedRoofPitch_radians As Double
        Get
            Return _hippedRoofPitch_degrees * 0.017453292519943295
        End Get
    End Property
    Public ReadOnly Property HippedRoofHeightOfSlope_mm() As Double
        Get
            Return Math.Tan(HippedRoofPitch_radians) * HippedRoofSlopeDistanceAcrossOnPlan_mm
        End Get
    End Property
    ''' <summary>
    ''' Atan2(across, along) gives the angle of the hip line on plan, measured from the direction
    ''' along the building.
    ''' </summary>
    Public ReadOnly Property HippedRoofPlanAngle_radians() As Double
        Get
            Return Math.Atan2(HippedRoofSlopeDistanceAcrossOnPlan_mm, HippedRoofSlopeDistanceAlongOnPlan_mm)
        End Get
    End Property
    ''' <summary>
    ''' Converts back with 180/π, so π/4 radians reads as 45 degrees.
    ''' </summary>
    Public ReadOnly Property HippedRoofPlanAngle_degrees() As Double
        Get
            Return HippedRoofPlanAngle_radians * (180 / Math.PI)
        End Get
    End Property
    ''' <summary>
    ''' Half the frame width, since hipped slopes rise from each side of the width to the middle: a
    ''' 20000 mm width gives 10000 mm.
    ''' </summary>
    Public ReadOnly Property HippedRoofSlopeDistanceAcrossOnPlan_mm() As Double
        Get
            Return _width_mm / 2
        End Get
    End Property
    Public ReadOnly Property HippedRoofSlopeDistanceAlongOnPlan_mm() As Double
        Get
            Return HippedRoofHeightOfSlope_mm / Math.Tan(HippedRoofPitch_radians)
        End Get
    End Property

    Public Property ParapetHeight_mm() As Single
        Get
            Return _parapetHeight_mm
        End Get
        Set(ByVal value As Single)
            _parapetHeight_mm = value
        End Set
    End Property

    Public ReadOnly Property ParapetHeight_m() As Single
        Get
            Return _parapetHeight_mm / 1000
        End Get
    End Property

    Public Property EavesRadius_mm() As Single
        Get
            Return _eavesRadius_mm
        End Get
        Set(ByVal value As Single)
            _eavesRadius_mm = value
        End Set
    End Property

    Public ReadOnly Property EavesRadius_m() As Single
        Get
            Return _eavesRadius_mm / 1000
        End Get
    End Property

    Public Property MansardSlope_degrees() As Single
        Get
            Return _mansardSlope_degrees
        End Get
        Set(ByVal value As Single)
            _mansardSlope_degrees = value
        End Set
    End Property

    Public Property NumberOfFrames() As Integer
        Get
            Return _numberOfFrames
        End Get
        Set(ByVal value As Integer)
            _numberOfFrames = value
        End Set
    End Property

    ''' <summary>
    ''' The frame's own apex is the top of every rise used in face lengths, outlines and bay
    ''' supports; the wall height it is measured from comes from the parent in the face lengths and
    ''' bay supports.
    ''' </summary>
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

    Public Property RoofDiagonalDimension_a_mm() As Integer
        Get
            Return _roofDiagonalDimension_a_mm
        End Get
        Set(ByVal value As Integer)
            _roofDiagonalDimension_a_mm = value
        End Set
    End Property

    Public Property RoofRafterSectionName As String
        Get
            Return _roofRafterSectionName
        End Get
        Set(ByVal value As String)
            _roofRafterSectionName = value
        End Set
    End Property

    Public Property RoofSheetingDimension_mm() As Single
        Get
            Return _roofSheetingDimension_mm
        End Get
        Set(ByVal value As Single)
            _roofSheetingDimension_mm = value
        End Set
    End Property

    Public Property RoofCladdingThickness_mm() As Single
        Get
            Return _roofCladdingThickness_mm
        End Get
        Set(ByVal value As Single)
            _roofCladdingThickness_mm = value
        End Set
    End Property

    Public Property GableHeight_mm() As Single
        Get
            Return _gableHeight_mm
        End Get
        Set(ByVal value As Single)
            _gableHeight_mm = value
        End Set
    End Property

    ''' <summary>
    ''' Read by both section outlines; Face1Length_mm, Face3Length_mm and UpdateBaySupports use the
    ''' parent's WallHeight_mm instead.
    ''' </summary>
    Public Property WallHeight_mm() As Single
        Get
            Return _wallHeight_mm
        End Get
        Set(ByVal value As Single)
            _wallHeight_mm = value
        End Set
    End Property

    Public Property OuterWallColumnSectionName() As String
        Get
            Return _outerWallColumnSectionName
        End Get
        Set(ByVal value As String)
            ' StrComp compares binary by default, so a name that differs only in letter case
            ' counts as a change and triggers a new lookup.
            If StrComp(value, _outerWallColumnSectionName) <> 0 Then
                _outerWallColumnSectionName = value
                ' The cached section follows the name, but the handed sections are not refreshed
                ' here.
                _outerWallColumnSection = Sections.Sections.SharedInstance.UniversalSection(_outerWallColumnSectionName)
            End If
        End Set
    End Property

    Public ReadOnly Property OuterWallColumnSection() As UniversalSection
        Get
            Return _outerWallColumnSection
        End Get
    End Property

    ''' <summary>
    ''' Gives 0 when no section is held, so the face offsets then count only sheeting and cladding.
    ''' </summary>
    Public ReadOnly Property OuterWallColumnSectionDepth() As Single
        Get
            If _outerWallColumnSection Is Nothing Then Return 0
            Return _outerWallColumnSection.SectionDepth_mm
        End Get
    End Property

    Public Property InnerWallColumnSectionName() As String
        Get
            Return _innerWallColumnSectionName
        End Get
        Set(ByVal value As String)
            If StrComp(value, _innerWallColumnSectionName) <> 0 Then
                _innerWallColumnSectionName = value
                _innerWallColumnSection = Sections.Sections.SharedInstance.UniversalSection(_innerWallColumnSectionName)
            End If
        End Set
    End Property

    Public ReadOnly Property InnerWallColumnSection() As UniversalSection
        Get
            Return _innerWallColumnSection
        End Get
    End Property

    Public ReadOnly Property InnerWallColumnSectionDepth() As Single
        Get
            If _innerWallColumnSection Is Nothing Then Return 0
            Return _innerWallColumnSection.SectionDepth_mm
        End Get
    End Property

    ''' <summary>
    ''' Derived from the outer-wall flag and the stored outer or inner name, so it is kept out of
    ''' XML serialization; the outer and inner names carry the data.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property LeftHandWallColumnSectionName As String
        Get
            ' In the middle frame of three neither flag is set, so both handed names read the
            ' inner name, and changing one handed name changes the other as well.
            If _leftHandOuterWall Then
                Return _outerWallColumnSectionName
            Else
                Return _innerWallColumnSectionName
            End If
        End Get
        Set(ByVal value As String)
            ' The outer or inner section is looked up again through its own name setter, and
            ' both handed sections are refreshed from the names.
            If _leftHandOuterWall Then
                If StrComp(value, _outerWallColumnSectionName) <> 0 Then
                    OuterWallColumnSectionName = value
                    _leftHandWallColumnSection = GetLeftHandWallColumnSection()
                    _rightHandWallColumnSection = GetRightHandWallColumnSection()
                End If
            Else
                If StrComp(value, _innerWallColumnSectionName) <> 0 Then
                    InnerWallColumnSectionName = value
                    _leftHandWallColumnSection = GetLeftHandWallColumnSection()
                    _rightHandWallColumnSection = GetRightHandWallColumnSection()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property LeftHandWallColumnSection() As UniversalSection
        Get
            Return _leftHandWallColumnSection
        End Get
    End Property

    ''' <summary>
    ''' Looks the section up again by name rather than reusing _outerWallColumnSection or
    ''' _innerWallColumnSection.
    ''' </summary>
    Private Function GetLeftHandWallColumnSection() As UniversalSection
        If _leftHandOuterWall Then
            Return Sections.Sections.SharedInstance.UniversalSection(_outerWallColumnSectionName)
        Else
            Return Sections.Sections.SharedInstance.UniversalSection(_innerWallColumnSectionName)
        End If
    End Function

    ''' <summary>
    ''' UpdateBaySupports uses half of this depth in the left rafter seat height.
    ''' </summary>
    Public ReadOnly Property LeftHandWallColumnSectionDepth() As Single
        Get
            If _leftHandWallColumnSection Is Nothing Then Return 0
            Return _leftHandWallColumnSection.SectionDepth_mm
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property RightHandWallColumnSectionName() As String
        Get
            If _rightHandOuterWall Then
                Return _outerWallColumnSectionName
            Else
                Return _innerWallColumnSectionName
            End If
        End Get
        Set(ByVal value As String)
            ' Mirrors the left-hand setter but is keyed on the right-hand flag; both handed
            ' sections are refreshed because the two sides share the outer and inner names.
            If _rightHandOuterWall Then
                If StrComp(value, _outerWallColumnSectionName) <> 0 Then
                    OuterWallColumnSectionName = value
                    _leftHandWallColumnSection = GetLeftHandWallColumnSection()
                    _rightHandWallColumnSection = GetRightHandWallColumnSection()
                End If
            Else
                If StrComp(value, _innerWallColumnSectionName) <> 0 Then
                    InnerWallColumnSectionName = value
                    _leftHandWallColumnSection = GetLeftHandWallColumnSection()
                    _rightHandWallColumnSection = GetRightHandWallColumnSection()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property RightHandWallColumnSection() As UniversalSection
        Get
            Return _rightHandWallColumnSection
        End Get
    End Property

    Private Function GetRightHandWallColumnSection() As UniversalSection
        If _rightHandOuterWall Then
            Return Sections.Sections.SharedInstance.UniversalSection(_outerWallColumnSectionName)
        Else
            Return Sections.Sections.SharedInstance.UniversalSection(_innerWallColumnSectionName)
        End If
    End Function

    ''' <summary>
    ''' UpdateBaySupports uses half of this depth in the right rafter seat height.
    ''' </summary>
    Public ReadOnly Property RightHandWallColumnSectionDepth() As Single
        Get
            If _rightHandWallColumnSection Is Nothing Then Return 0
            Return _rightHandWallColumnSection.SectionDepth_mm
        End Get
    End Property

    Public Property WallFace1SheetingDimension_mm() As Single
        Get
            Return _wallFace1SheetingDimension_mm
        End Get
        Set(ByVal value As Single)
            _wallFace1SheetingDimension_mm = value
        End Set
    End Property

    Public Property WallFace1CladdingThickness_mm() As Single
        Get
            Return _wallFace1CladdingThickness_mm
        End Get
        Set(ByVal value As Single)
            _wallFace1CladdingThickness_mm = value
        End Set
    End Property

    Public Property WallFace1EavesBeamOffset_mm() As Single
        Get
            Return _wallFace1EavesBeamOffset_mm
        End Get
        Set(ByVal value As Single)
            _wallFace1EavesBeamOffset_mm = value
        End Set
    End Property

    Public Property WallFace2SheetingDimension_mm() As Single
        Get
            Return _wallFace2SheetingDimension_mm
        End Get
        Set(ByVal value As Single)
            _wallFace2SheetingDimension_mm = value
        End Set
    End Property

    Public Property WallFace2CladdingThickness_mm() As Single
        Get
            Return _wallFace2CladdingThickness_mm
        End Get
        Set(ByVal value As Single)
            _wallFace2CladdingThickness_mm = value
        End Set
    End Property

    Public Property WallFace2EavesBeamOffset_mm() As Single
        Get
            Return _wallFace2EavesBeamOffset_mm
        End Get
        Set(ByVal value As Single)
            _wallFace2EavesBeamOffset_mm = value
        End Set
    End Property

    Public Property WallFace3SheetingDimension_mm() As Single
        Get
            Return _wallFace3SheetingDimension_mm
        End Get
        Set(ByVal value As Single)
            _wallFace3SheetingDimension_mm = value
        End Set
    End Property

    Public Property WallFace3CladdingThickness_mm() As Single
        Get
            Return _wallFace3CladdingThickness_mm
        End Get
        Set(ByVal value As Single)
            _wallFace3CladdingThickness_mm = value
        End Set
    End Property

    Public Property WallFace3EavesBeamOffset_mm() As Single
        Get
            Return _wallFace3EavesBeamOffset_mm
        End Get
        Set(ByVal value As Single)
            _wallFace3EavesBeamOffset_mm = value
        End Set
    End Property

    Public Property WallFace4SheetingDimension_mm() As Single
        Get
            Return _wallFace4SheetingDimension_mm
        End Get
        Set(ByVal value As Single)
            _wallFace4SheetingDimension_mm = value
        End Set
    End Property

    Public Property WallFace4CladdingThickness_mm() As Single
        Get
            Return _wallFace4CladdingThickness_mm
        End Get
        Set(ByVal value As Single)
            _wallFace4CladdingThickness_mm = value
        End Set
    End Property

    Public Property WallFace4EavesBeamOffset_mm() As Single
        Get
            Return _wallFace4EavesBeamOffset_mm
        End Get
        Set(ByVal value As Single)
            _wallFace4EavesBeamOffset_mm = value
        End Set
    End Property

    Public Property InternalEavesBeamOffset_mm() As Single
        Get
            Return _internalEavesBeamOffset_mm
        End Get
        Set(ByVal value As Single)
            _internalEavesBeamOffset_mm = value
        End Set
    End Property


    Public Property InternalVolumeOfBuilding_m3() As Double
        Get
            Return _internalVolumeOfBuilding_m3
        End Get
        Set(ByVal value As Double)
            _internalVolumeOfBuilding_m3 = value
        End Set
    End Property


    Public Property TypeOfStructure() As BuildingDimensions.StructureTypes
        Get
            Return _typeOfStructure
        End Get
        Set(ByVal value As BuildingDimensions.StructureTypes)
            _typeOfStructure = value
        End Set
    End Property

    Public Property Length_mm() As Single
        Get
            Return _length_mm
        End Get
        Set(ByVal value As Single)
            _length_mm = value
        End Set
    End Property

    Public ReadOnly Property Length_m() As Single
        Get
            Return _length_mm / 1000
        End Get
    End Property

    Public Property Width_mm() As Single
        Get
            Return _width_mm
        End Get
        Set(ByVal value As Single)
            _width_mm = value
        End Set
    End Property

    Public ReadOnly Property Width_m() As Single
        Get
            Return _width_mm / 1000
        End Get
    End Property

    Public Property Origin_mm() As TallaTra.Drawing.Point3DF
        Get
            Return _Origin_mm
        End Get
        Set(ByVal value As TallaTra.Drawing.Point3DF)
            _Origin_mm = value
        End Set
    End Property

    ''' <summary>
    ''' Divides each coordinate by 1000 into a new point; _Origin_mm itself is left in millimetres.
    ''' </summary>
    Public ReadOnly Property Origin_m() As Point3DF
        Get
            Return New Point3DF(_Origin_mm.X / 1000, _Origin_mm.Y / 1000, _Origin_mm.Z / 1000)
        End Get
    End Property

    ''' <summary>
    ''' This origin takes into account the offset for the wall cladding.
    ''' </summary>
    Public ReadOnly Property OverallOrigin_mm() As Point3DF
        Get
            ' Moves the origin out by the Face4 offset in X and the Face3 offset in Y and keeps Z.
            ' For a frame whose left-hand wall is not outer the Face3 offset is 0, so only X
            ' moves.
            Return New Point3DF(_Origin_mm.X - OffsetFromFace4_mm, _
                                _Origin_mm.Y - OffsetFromFace3_mm, _
                                _Origin_mm.Z)
        End Get
    End Property

    Public Property BuildingBays() As BuildingBays
        Get
            Return _buildingBays
        End Get
        Set(ByVal value As BuildingBays)
            ' Makes this frame the bays' parent before storing them; assigning Nothing throws
            ' because Parent is set on the value first.
            value.Parent = Me
            _buildingBays = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the dimension of the highest dimension: The wall height, the apex height or the gable height.
    ''' </summary>
    Public ReadOnly Property HighestDimension_mm() As Single
        Get
            ' Mixes sources: the apex is this frame's own, while the wall and gable heights come
            ' from the parent BuildingDimensions, which must be set. Example: apex 6000, parent
            ' wall 5000 and parent gable 6500 give 6500.
            Return Math.Max(Math.Max(_apexHeight_mm, _parentBuildingDimensions.WallHeight_mm), _parentBuildingDimensions.GableHeight_mm)
        End Get
    End Property

    Public ReadOnly Property HighestDimension_m() As Single
        Get
            Return HighestDimension_mm / 1000
        End Get
    End Property

    ''' <summary>
    ''' Face1 is the face at the far Y edge. Half the outer column depth plus sheeting plus
    ''' cladding, counted only when the right-hand wall is outer. Example: a 500 mm deep column with
    ''' the default 211 mm sheeting and 80 mm cladding gives 250 + 211 + 80 = 541 mm; an inner
    ''' right-hand wall gives 0.
    ''' </summary>
    Public ReadOnly Property OffsetFromFace1_mm() As Single
        Get
            If RightHandOuterWall Then
                Return OuterWallColumnSectionDepth / 2 + _wallFace1SheetingDimension_mm + _wallFace1CladdingThickness_mm
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Face2 and Face4 are the faces at the X ends; their offsets are always counted, whatever the
    ''' outer-wall flags.
    ''' </summary>
    Public ReadOnly Property OffsetFromFace2_mm() As Single
        Get
            Return OuterWallColumnSectionDepth / 2 + _wallFace2SheetingDimension_mm + _wallFace2CladdingThickness_mm
        End Get
    End Property

    ''' <summary>
    ''' Near-Y counterpart of OffsetFromFace1_mm, keyed on the left-hand flag; under
    ''' GetLeftHandOuterWall only the first frame or a frame with NumberOfFrames of 1 gets a
    ''' non-zero value.
    ''' </summary>
    Public ReadOnly Property OffsetFromFace3_mm() As Single
        Get
            If LeftHandOuterWall Then
                Return OuterWallColumnSectionDepth / 2 + _wallFace3SheetingDimension_mm + _wallFace3CladdingThickness_mm
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property OffsetFromFace4_mm() As Single
        Get
            Return OuterWallColumnSectionDepth / 2 + _wallFace4SheetingDimension_mm + _wallFace4CladdingThickness_mm
        End Get
    End Property

    ''' <summary>
    ''' Horizontal run of one roof slope, worked out as rise over tan(pitch), where the rise is this
    ''' frame's apex less the parent's wall height and the pitch is the parent's. Example: apex
    ''' 6000, wall 5000 and 10 degrees give 1000 / 0.1763 ≈ 5671 mm. A roof type outside the listed
    ''' cases makes the property return 0.
    ''' </summary>
    Public ReadOnly Property Face1Length_mm() As Single
        Get
            Dim myBuildingDimensions As BuildingDimensions = _parentBuildingDimensions
            Select Case _roofType
                Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, _
                    BuildingDimensions.RoofTypes.FlatWithMansardEaves, _
                    BuildingDimensions.RoofTypes.FlatWithParapets, _
                    BuildingDimensions.RoofTypes.FlatWithSharpEaves
                    Dim dblRoofFaceHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                    Dim dblRoofFacePitch_radians As Double = myBuildingDimensions.RoofPitch_degrees * (Math.PI / 180.0)
                    ' A zero flat-roof pitch would divide by tan(0), so half the width is returned
                    ' instead.
                    If dblRoofFacePitch_radians = 0 Then Return _width_mm / 2
                    Return CSng(dblRoofFaceHeightOfSlope_mm / Math.Tan(dblRoofFacePitch_radians))
                ' The mono-pitched slope spans the whole width.
                Case BuildingDimensions.RoofTypes.MonoPitched
                    Return _width_mm
                ' Uses the Face1 pitch; Face3Length_mm uses the Face3 pitch for the other slope.
                Case BuildingDimensions.RoofTypes.DuoPitched
                    Dim dblRoofFaceHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                    Dim dblRoofFacePitch_radians As Double = myBuildingDimensions.Face1RoofPitch_degrees * (Math.PI / 180.0)
                    Return CSng(dblRoofFaceHeightOfSlope_mm / Math.Tan(dblRoofFacePitch_radians))
                Case BuildingDimensions.RoofTypes.Hipped
                    Dim dblHippedRoofHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                    Dim dblRoofFacePitch_radians As Double = myBuildingDimensions.HippedRoofPitch_degrees * (Math.PI / 180.0)
                    Return CSng(dblHippedRoofHeightOfSlope_mm / Math.Tan(dblRoofFacePitch_radians))
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Mirror of Face1Length_mm; only the DuoPitched case differs, where the Face3 pitch is used.
    ''' </summary>
    Public ReadOnly Property Face3Length_mm() As Single
        Get
            Dim myBuildingDimensions As BuildingDimensions = _parentBuildingDimensions
            Select Case _roofType
                Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, _
                    BuildingDimensions.RoofTypes.FlatWithMansardEaves, _
                    BuildingDimensions.RoofTypes.FlatWithParapets, _
                    BuildingDimensions.RoofTypes.FlatWithSharpEaves
                    Dim dblRoofFaceHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                    Dim dblRoofFacePitch_radians As Double = myBuildingDimensions.RoofPitch_degrees * (Math.PI / 180.0)
                    If dblRoofFacePitch_radians = 0 Then Return _width_mm / 2
                    Return CSng(dblRoofFaceHeightOfSlope_mm / Math.Tan(dblRoofFacePitch_radians))
                Case BuildingDimensions.RoofTypes.MonoPitched
                    Return _width_mm
                Case BuildingDimensions.RoofTypes.DuoPitched
                    Dim dblRoofFaceHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                    Dim dblRoofFacePitch_radians As Double = myBuildingDimensions.Face3RoofPitch_degrees * (Math.PI / 180.0)
                    Return CSng(dblRoofFaceHeightOfSlope_mm / Math.Tan(dblRoofFacePitch_radians))
                Case BuildingDimensions.RoofTypes.Hipped
                    Dim dblHippedRoofHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                    Dim dblRoofFacePitch_radians As Double = myBuildingDimensions.HippedRoofPitch_degrees * (Math.PI / 180.0)
                    Return CSng(dblHippedRoofHeightOfSlope_mm / Math.Tan(dblRoofFacePitch_radians))
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Example: a 30000 mm length with 541 mm at each end gives 31082 mm.
    ''' </summary>
    Public ReadOnly Property OverallLength_mm() As Single
        Get
            Return _length_mm + OffsetFromFace2_mm + OffsetFromFace4_mm
        End Get
    End Property

    Public ReadOnly Property OverallLength_m() As Single
        Get
            Return OverallLength_mm / 1000
        End Get
    End Property

    ''' <summary>
    ''' The Face1 and Face3 offsets depend on the outer-wall flags, so a middle frame's overall
    ''' width equals its width.
    ''' </summary>
    Public ReadOnly Property OverallWidth_mm() As Single
        Get
            Return _width_mm + OffsetFromFace1_mm + OffsetFromFace3_mm
        End Get
    End Property

    Public ReadOnly Property OverallWidth_m() As Single
        Get
            Return OverallWidth_mm / 1000
        End Get
    End Property

    Public ReadOnly Property LeftHandOuterWall() As Boolean
        Get
            Return _leftHandOuterWall
        End Get
    End Property

    ''' <summary>
    ''' Rules checked in order: a lone frame and the first frame get an outer left-hand wall; every
    ''' other frame gets False.
    ''' </summary>
    Private Function GetLeftHandOuterWall() As Boolean
        If _numberOfFrames = 1 Then Return True 'Left hand wall is an outer wall if there is only 1 frame.
        If _frameNumber = 1 Then Return True 'Left hand wall is an outer wall for the first frame.
        If _frameNumber = _numberOfFrames AndAlso False Then Return True 'Left hand wall is an outer wall for the last frame given a list of design criteria.
        Return False
    End Function


    Public ReadOnly Property RightHandOuterWall() As Boolean
        Get
            Return _rightHandOuterWall
        End Get
    End Property

    ''' <summary>
    ''' A lone frame has both walls outer, the first of several has an inner right-hand wall, and
    ''' the last has an outer one. With three frames: frame 1 is outer left and inner right, frame 2
    ''' is inner on both sides, frame 3 is inner left and outer right.
    ''' </summary>
    Private Function GetRightHandOuterWall() As Boolean
        If _numberOfFrames = 1 Then Return True 'Right hand wall is an outer wall if there is only 1 frame.
        If _frameNumber = 1 Then Return False 'Right hand wall is not an outer wall for the first frame.
        If _frameNumber = _numberOfFrames Then Return True 'Right hand wall is an outer wall for the last frame.
        Return False
    End Function


    ''' <summary>
    ''' True for a mono-pitched roof or for the first frame.
    ''' </summary>
    Public ReadOnly Property LeftHandLowEaves() As Boolean
        Get
            If _roofType = BuildingDimensions.RoofTypes.MonoPitched Then Return True
            If _frameNumber = 1 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True only for a mono-pitched roof.
    ''' </summary>
    Public ReadOnly Property LeftHandHighEaves() As Boolean
        Get
            If _roofType = BuildingDimensions.RoofTypes.MonoPitched Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True for the only frame or the last frame, whatever the roof type.
    ''' </summary>
    Public ReadOnly Property RightHandLowEaves() As Boolean
        Get
            If _numberOfFrames = 1 OrElse _frameNumber = _numberOfFrames Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property RightHandHighEaves() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Drawing Queries and Methods"
    ''' <summary>
    ''' Returns a Polygon2DF of the plan of the frame. Coordinates are in millimetres.
    ''' </summary>
    Public ReadOnly Property PlanToPolygon2DF() As TallaTra.Drawing.Polygon2DF
        Get
            Dim rv As TallaTra.Drawing.Polygon2DF

            ' VB arrays are declared by upper bound, so this holds four corners, indices 0 to 3.
            Dim myPoints(3) As System.Drawing.PointF

            ' Corners are taken from the origin without cladding offsets, in the order origin,
            ' origin plus width, origin plus length and width, origin plus length.
            myPoints(0) = New PointF(_Origin_mm.X, _
                                     _Origin_mm.Y)
            myPoints(1) = New PointF(_Origin_mm.X, _
                                     _Origin_mm.Y + _width_mm)
            myPoints(2) = New PointF(_Origin_mm.X + _length_mm, _
                                     _Origin_mm.Y + _width_mm)
            myPoints(3) = New PointF(_Origin_mm.X + _length_mm, _
                                     _Origin_mm.Y)

            rv = New TallaTra.Drawing.Polygon2DF(myPoints)

            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Returns a Polygon2DF of the section of the frame seen along the building. Coordinates are in millimetres.
    ''' </summary>
    Public ReadOnly Property AlongToPolygon2DF() As TallaTra.Drawing.Polygon2DF
        Get
            ' Section in the Y–Z plane: heights start at 0 rather than origin Z, and horizontal
            ' positions start at origin Y less the parent's Face3 offset and span the width plus
            ' the parent's Face3 and Face1 offsets. Each six-point outline runs base left, left
            ' eaves, start of the top, end of the top, right eaves, base right.
            Dim rv As TallaTra.Drawing.Polygon2DF
            Dim myBuildingDimensions As BuildingDimensions = _parentBuildingDimensions

            Select Case _roofType
                Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, _
                  BuildingDimensions.RoofTypes.FlatWithMansardEaves, _
                  BuildingDimensions.RoofTypes.FlatWithParapets, _
                  BuildingDimensions.RoofTypes.FlatWithSharpEaves

                    Dim ctTotalWidth_mm As Single
                    Dim ctLeftJuncYPos, ctRightJuncYPos As Single
                    Dim ctLeftWallHeight_mm, ctRightWallHeight_mm As Single
                    Dim dblRoofHeightOfSlope_mm As Double
                    Dim ctRoofFaceLength_mm As Single
                    Dim ctRoofDiagonalDimension As Single
                    Dim dblRoofPitch_rad As Double
                    Dim ctApexHeight_mm As Single
                    With myBuildingDimensions
                        ' Worked example: width 20000 mm with parent offsets of 541 mm each gives
                        ' 21082 mm, and the left edge sits at origin Y − 541; with apex 6000, wall
                        ' 5000 and 10 degrees the run is 5671, so the flat top lies between left +
                        ' 5671 and left + 21082 − 5671.
                        ctTotalWidth_mm = _width_mm + .OffsetFromFace3_mm + .OffsetFromFace1_mm
                        ctLeftJuncYPos = -.OffsetFromFace3_mm + _Origin_mm.Y
                        ctLeftWallHeight_mm = _wallHeight_mm
                        ctApexHeight_mm = _apexHeight_mm
                        dblRoofHeightOfSlope_mm = ctApexHeight_mm - ctLeftWallHeight_mm
                        dblRoofPitch_rad = _roofPitch_degrees * (Math.PI / 180.0)
                        ' A pitch of 0 falls back to half the width, as Face1Length_mm does.
                        ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        If dblRoofPitch_rad = 0 Then ctRoofFaceLength_mm = _width_mm / 2
                        ctRightJuncYPos = ctLeftJuncYPos + ctRoofFaceLength_mm
                        ' Both eaves share one height because both slopes fall from the same apex.
                        ctRightWallHeight_mm = ctLeftWallHeight_mm
                        If dblRoofPitch_rad <> 0 Then ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        ' ctRoofDiagonalDimension is the horizontal position where the right slope
                        ' begins, one run back from the right outer edge.
                        ctRoofDiagonalDimension = ctLeftJuncYPos + ctTotalWidth_mm - ctRoofFaceLength_mm

                        Dim points(5) As PointF
                        points(0) = New PointF(ctLeftJuncYPos, 0)
                        points(1) = New PointF(ctLeftJuncYPos, 0 + ctLeftWallHeight_mm)
                        points(2) = New PointF(ctRightJuncYPos, 0 + ctApexHeight_mm)
                        points(3) = New PointF(ctRoofDiagonalDimension, 0 + ctApexHeight_mm)
                        points(4) = New PointF(ctLeftJuncYPos + ctTotalWidth_mm, 0 + ctRightWallHeight_mm)
                        points(5) = New PointF(ctLeftJuncYPos + ctTotalWidth_mm, 0)

                        rv = New TallaTra.Drawing.Polygon2DF(points)
                        Return rv
                    End With

                ' Four points only: the left wall up to the wall height, one slope rising to the
                ' apex height at the right outer edge, and the base there.
                Case BuildingDimensions.RoofTypes.MonoPitched
                    Dim ctLeftWallHeight_mm As Single
                    Dim ctApexHeight_mm As Single
                    Dim ctTotalWidth_mm As Single
                    Dim ctJuncYPos As Single
                    With myBuildingDimensions
                        ctLeftWallHeight_mm = _wallHeight_mm
                        ctApexHeight_mm = _apexHeight_mm
                        ctTotalWidth_mm = _width_mm + .OffsetFromFace3_mm + .OffsetFromFace1_mm
                        ctJuncYPos = -.OffsetFromFace3_mm + _Origin_mm.Y

                        Dim points(3) As PointF
                        points(0) = New PointF(ctJuncYPos, 0)
                        points(1) = New PointF(ctJuncYPos, 0 + ctLeftWallHeight_mm)
                        points(2) = New PointF(ctJuncYPos + ctTotalWidth_mm, 0 + ctApexHeight_mm)
                        points(3) = New PointF(ctJuncYPos + ctTotalWidth_mm, 0)

                        rv = New TallaTra.Drawing.Polygon2DF(points)
                        Return rv
                    End With

                ' The left run uses the Face3 pitch and the right run the Face1 pitch, so the two
                ' sides of the ridge can differ while both start from the same wall height.
                Case BuildingDimensions.RoofTypes.DuoPitched
                    Dim ctTotalWidth_mm As Single
                    Dim ctLeftJuncYPos, ctRightJuncYPos As Single
                    Dim ctLeftWallHeight_mm, ctRightWallHeight_mm As Single
                    Dim dblRoofHeightOfSlope_mm As Double
                    Dim ctRoofFaceLength_mm As Single
                    Dim ctRoofDiagonalDimension As Single
                    Dim dblRoofPitch_rad As Double
                    Dim ctApexHeight_mm As Single
                    With myBuildingDimensions
                        ctTotalWidth_mm = _width_mm + .OffsetFromFace3_mm + .OffsetFromFace1_mm
                        ctLeftJuncYPos = -.OffsetFromFace3_mm + _Origin_mm.Y
                        ctLeftWallHeight_mm = _wallHeight_mm
                        ctApexHeight_mm = _apexHeight_mm
                        dblRoofHeightOfSlope_mm = ctApexHeight_mm - ctLeftWallHeight_mm
                        dblRoofPitch_rad = _face3RoofPitch_degrees * (Math.PI / 180.0)
                        ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        ctRightJuncYPos = ctLeftJuncYPos + ctRoofFaceLength_mm
                        ctRightWallHeight_mm = ctLeftWallHeight_mm
                        dblRoofPitch_rad = _face1RoofPitch_degrees * (Math.PI / 180.0)
                        ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        ctRoofDiagonalDimension = ctLeftJuncYPos + ctTotalWidth_mm - ctRoofFaceLength_mm

                        Dim points(5) As PointF
                        points(0) = New PointF(ctLeftJuncYPos, 0)
                        points(1) = New PointF(ctLeftJuncYPos, 0 + ctLeftWallHeight_mm)
                        points(2) = New PointF(ctRightJuncYPos, 0 + ctApexHeight_mm)
                        points(3) = New PointF(ctRoofDiagonalDimension, 0 + ctApexHeight_mm)
                        points(4) = New PointF(ctLeftJuncYPos + ctTotalWidth_mm, 0 + ctRightWallHeight_mm)
                        points(5) = New PointF(ctLeftJuncYPos + ctTotalWidth_mm, 0)

                        rv = New TallaTra.Drawing.Polygon2DF(points)
                        Return rv
                    End With
                ' Both runs use the one hipped pitch, so the ridge sits centred between the outer
                ' edges.
                Case BuildingDimensions.RoofTypes.Hipped
                    Dim ctTotalWidth_mm As Single
                    Dim ctLeftJuncYPos, ctRightJuncYPos As Single
                    Dim ctLeftWallHeight_mm, ctRightWallHeight_mm As Single
                    Dim dblRoofHeightOfSlope_mm As Double
                    Dim ctRoofFaceLength_mm As Single
                    Dim ctRoofDiagonalDimension As Single
                    Dim dblRoofPitch_rad As Double
                    Dim ctApexHeight_mm As Single
                    With myBuildingDimensions
                        ctTotalWidth_mm = _width_mm + .OffsetFromFace3_mm + .OffsetFromFace1_mm
                        ctLeftJuncYPos = -.OffsetFromFace3_mm + _Origin_mm.Y
                        ctLeftWallHeight_mm = _wallHeight_mm
                        ctApexHeight_mm = _apexHeight_mm
                        dblRoofHeightOfSlope_mm = ctApexHeight_mm - ctLeftWallHeight_mm
                        dblRoofPitch_rad = _hippedRoofPitch_degrees * (Math.PI / 180.0)
                        ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        ctRightJuncYPos = ctLeftJuncYPos + ctRoofFaceLength_mm
                        ctRightWallHeight_mm = ctLeftWallHeight_mm
                        ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        ctRoofDiagonalDimension = ctLeftJuncYPos + ctTotalWidth_mm - ctRoofFaceLength_mm

                        Dim points(5) As PointF
                        points(0) = New PointF(ctLeftJuncYPos, 0)
                        points(1) = New PointF(ctLeftJuncYPos, 0 + ctLeftWallHeight_mm)
                        points(2) = New PointF(ctRightJuncYPos, 0 + ctApexHeight_mm)
                        points(3) = New PointF(ctRoofDiagonalDimension, 0 + ctApexHeight_mm)
                        points(4) = New PointF(ctLeftJuncYPos + ctTotalWidth_mm, 0 + ctRightWallHeight_mm)
                        points(5) = New PointF(ctLeftJuncYPos + ctTotalWidth_mm, 0)

                        rv = New TallaTra.Drawing.Polygon2DF(points)
                        Return rv
                    End With
            End Select

            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Returns a Polygon2DF of the section of a hipped frame seen across the building. Coordinates are in millimetres.
    ''' </summary>
    Public ReadOnly Property AcrossToPolygon2DF() As TallaTra.Drawing.Polygon2DF
        Get
            ' Section along X for a hipped roof only: positions start at origin X less the
            ' parent's Face4 offset and span the length plus the parent's Face4 and Face2 offsets;
            ' the ridge lies between one run in from each end.
            Dim rv As TallaTra.Drawing.Polygon2DF
            Dim myBuildingDimensions As BuildingDimensions = _parentBuildingDimensions

            Select Case _roofType
                Case BuildingDimensions.RoofTypes.Hipped
                    Dim ctTotalLength_mm As Single
                    Dim ctLeftJuncXPos, ctRightJuncXPos As Single
                    Dim ctLeftWallHeight_mm As Single
                    Dim dblRoofHeightOfSlope_mm As Double
                    Dim ctRoofFaceLength_mm As Single
                    Dim ctRoofDiagonalDimension As Single
                    Dim dblRoofPitch_rad As Double
                    Dim ctApexHeight_mm As Single

                    With myBuildingDimensions
                        ctTotalLength_mm = _length_mm + .OffsetFromFace4_mm + .OffsetFromFace2_mm
                        ctLeftJuncXPos = -.OffsetFromFace4_mm + _Origin_mm.X
                        ctLeftWallHeight_mm = _wallHeight_mm
                        ctApexHeight_mm = _apexHeight_mm
                        dblRoofHeightOfSlope_mm = ctApexHeight_mm - ctLeftWallHeight_mm
                        dblRoofPitch_rad = _hippedRoofPitch_degrees * (Math.PI / 180.0)
                        ctRoofFaceLength_mm = CSng(dblRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_rad))
                        ' ctRightJuncXPos is the ridge end, one run back from the right outer
                        ' edge; ctRoofDiagonalDimension is the ridge start, one run in from the
                        ' left.
                        ctRightJuncXPos = ctLeftJuncXPos + ctTotalLength_mm - ctRoofFaceLength_mm
                        ctRoofDiagonalDimension = ctLeftJuncXPos + ctRoofFaceLength_mm

                        Dim points(5) As PointF
                        points(0) = New PointF(ctLeftJuncXPos, 0)
                        points(1) = New PointF(ctLeftJuncXPos, 0 + ctLeftWallHeight_mm)
                        points(2) = New PointF(ctRoofDiagonalDimension, 0 + ctApexHeight_mm)
                        points(3) = New PointF(ctRightJuncXPos, 0 + ctApexHeight_mm)
                        points(4) = New PointF(ctLeftJuncXPos + ctTotalLength_mm, 0 + ctLeftWallHeight_mm)
                        points(5) = New PointF(ctLeftJuncXPos + ctTotalLength_mm, 0)

                        rv = New TallaTra.Drawing.Polygon2DF(points)
                        Return rv
                    End With
            End Select

            ' Any roof type other than Hipped yields a Polygon2DF made by its parameterless
            ' constructor instead of an outline.
            rv = New TallaTra.Drawing.Polygon2DF
            Return rv
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub New()
        ' Goes through the BuildingBays setter so the new bays get this frame as parent, then sets
        ' one bay along the building; the across count is left alone until RoofType changes.
        Me.BuildingBays = New BuildingBays
        _buildingBays.NumberOfBaysAlongTheBuilding = 1
    End Sub
    Public Sub New(ByVal parent As Object)
        Me.New()
        ' The field is set directly, not through Parent, so the cached frame number, outer-wall
        ' flags, handed sections and parent references keep their defaults until
        ' UpdateParentDependentProperties runs.
        _parent = parent
    End Sub

    ''' <summary>
    ''' For the current roof type, works out the heights at which rafters sit on the wall columns
    ''' and where each roof slope meets the interior, then passes them to
    ''' BuildingBays.UpdateBaySupports, or UpdateHippedRoofBaySupports for a hipped roof. The
    ''' parent's wall height, pitches, roof offset and face offsets drive every case, and this frame
    ''' supplies apex, origin, width and the handed column sections; lastFrame is passed through
    ''' unchanged.
    ''' </summary>
    Public Sub UpdateBaySupports(ByVal lastFrame As Boolean)

        Dim myBuildingDimensions As BuildingDimensions = _parentBuildingDimensions
        Dim rafterSectionName As String = myBuildingDimensions.RoofRafterSectionName
        ' Each of these three depth values holds half the member depth: half the rafter and half
        ' of each handed column, used to shift seats from member centre lines.
        Dim rafterSectionDepth_mm As Double = myBuildingDimensions.RoofRafterSectionDepth / 2.0
        Dim leftWallColumnSectionName As String = LeftHandWallColumnSectionName
        Dim leftWallColumnSectionDepth_mm As Double = LeftHandWallColumnSectionDepth / 2
        Dim rightWallColumnSectionName As String = RightHandWallColumnSectionName
        Dim rightWallColumnSectionDepth_mm As Double = RightHandWallColumnSectionDepth / 2


        Select Case _roofType
            Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, _
              BuildingDimensions.RoofTypes.FlatWithMansardEaves, _
              BuildingDimensions.RoofTypes.FlatWithParapets, _
              BuildingDimensions.RoofTypes.FlatWithSharpEaves
                Dim ctXPos, ctYPos As Double
                Dim ctRafterXPos, ctFace3RafterYPos, ctFace1RafterYPos As Double
                Dim ctRafterOffsetFromFace1InteriorAtRoof_mm, ctRafterOffsetFromFace3Interior_mm As Double
                Dim ctBayOriginYPos As Double
                Dim ctBayWidth As Double
                Dim ctRoofHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                Dim dblRoofPitch_radians As Double = myBuildingDimensions.RoofPitch_degrees * (Math.PI / 180.0)
                Dim ctOffsetFromRoof_mm As Double
                ' Dividing by cos(pitch) turns the parent's roof offset into a vertical distance
                ' on the slope, for example 300 / 0.9848 ≈ 304.6 mm at 10 degrees; a zero pitch
                ' uses the offset as it is.
                If dblRoofPitch_radians = 0 Then
                    ctOffsetFromRoof_mm = myBuildingDimensions.OffsetFromRoof_mm
                Else
                    ctOffsetFromRoof_mm = myBuildingDimensions.OffsetFromRoof_mm / Math.Cos(dblRoofPitch_radians)
                End If
                ' The two interior heights are equal, since the flat variants slope the same way
                ' on both sides.
                Dim Face3RafterInteriorAtRoofZPos_mm As Double = _apexHeight_mm - ctOffsetFromRoof_mm
                Dim Face1RafterInteriorAtRoofZPos_mm As Double = Face3RafterInteriorAtRoofZPos_mm

                Dim ctFace3RafterEaveAtRoofXPos As Double
                Dim ctFace3RafterInteriorAtRoofXPos As Double
                ctBayOriginYPos = _Origin_mm.Y

                ' At zero pitch both slopes meet at mid-width: the interior position is the centre
                ' line, and ctFace3RafterEaveAtRoofXPos takes the interior height unchanged.
                If dblRoofPitch_radians = 0 Then
                    ctBayWidth = _width_mm / 2.0
                    ctFace3RafterEaveAtRoofXPos = Face3RafterInteriorAtRoofZPos_mm
                    ctFace3RafterInteriorAtRoofXPos = ctBayOriginYPos + ctBayWidth
                Else
                    ' Run is rise over tan(pitch); subtracting the Face3 offset leaves the run
                    ' from the interior face to the top, and tan(pitch) times that is the drop.
                    ' Example: rise 1000 at 45 degrees gives a run of 1000; with a 541 mm offset
                    ' the drop is 459 mm and the interior point sits 459 mm in from origin Y.
                    ctBayWidth = ctRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_radians)
                    ctRafterOffsetFromFace3Interior_mm = ctBayWidth - myBuildingDimensions.OffsetFromFace3_mm
                    Dim ctRafterHeightDifference_mm As Double = Math.Tan(dblRoofPitch_radians) * ctRafterOffsetFromFace3Interior_mm
                    ctFace3RafterEaveAtRoofXPos = Face3RafterInteriorAtRoofZPos_mm - ctRafterHeightDifference_mm
                    ' Converting the drop back through tan(pitch) gives the run less the Face3
                    ' offset again, now measured from origin Y.
                    Dim ctRoofHeightOfSlopeBetween_mm As Double = Face3RafterInteriorAtRoofZPos_mm - ctFace3RafterEaveAtRoofXPos
                    Dim ctFace3RafterRunBetween_mm As Double = ctRoofHeightOfSlopeBetween_mm / Math.Tan(dblRoofPitch_radians)
                    ctFace3RafterInteriorAtRoofXPos = ctBayOriginYPos + ctFace3RafterRunBetween_mm
                End If

                Dim ctFace1RafterEaveAtRoofXPos As Double
                Dim ctFace1RafterInteriorAtRoofXPos As Double
                ' Face1 is worked inward from the far edge, origin Y plus width, so its run is
                ' subtracted; this far-edge value is also what reaches the bays as
                ' ctBayOriginYPos.
                ctBayOriginYPos = _Origin_mm.Y + _width_mm

                If dblRoofPitch_radians = 0 Then
                    ctFace1RafterEaveAtRoofXPos = Face1RafterInteriorAtRoofZPos_mm
                    ' Reuses ctBayWidth from the Face3 step, which at zero pitch is half the
                    ' width, so both interior positions meet at the centre line.
                    ctFace1RafterInteriorAtRoofXPos = ctBayOriginYPos - ctBayWidth
                Else
                    ctBayWidth = ctRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_radians)
                    ctRafterOffsetFromFace1InteriorAtRoof_mm = ctBayWidth - myBuildingDimensions.OffsetFromFace1_mm
                    Dim ctRafterHeightDifference_mm As Double = Math.Tan(dblRoofPitch_radians) * ctRafterOffsetFromFace1InteriorAtRoof_mm
                    ctFace1RafterEaveAtRoofXPos = Face1RafterInteriorAtRoofZPos_mm - ctRafterHeightDifference_mm
                    Dim ctRoofHeightOfSlopeBetween_mm As Double = Face1RafterInteriorAtRoofZPos_mm - ctFace1RafterEaveAtRoofXPos
                    Dim ctFace1RafterRunBetween_mm As Double = ctRoofHeightOfSlopeBetween_mm / Math.Tan(dblRoofPitch_radians)
                    ctFace1RafterInteriorAtRoofXPos = ctBayOriginYPos - ctFace1RafterRunBetween_mm
                End If


                ctXPos = 0
                ' The seat offset is half the rafter depth over cos(pitch), the vertical
                ' half-depth of a sloping rafter, plus tan(pitch) times half the column depth, the
                ' slope's rise across half the column. Example: a 400 mm rafter on a 500 mm column
                ' at 10 degrees gives 200 / 0.9848 + 0.1763 × 250 ≈ 203.1 + 44.1 = 247.2 mm.
                If dblRoofPitch_radians = 0 Then
                    ctRafterXPos = rafterSectionDepth_mm
                Else
                    ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                    ctRafterXPos = ctRafterXPos + Math.Tan(dblRoofPitch_radians) * leftWallColumnSectionDepth_mm
                End If
                ' The left seat adds the left column's term to the Face3 value; the right seat
                ' below uses the right column and the Face1 value.
                ctFace3RafterYPos = ctFace3RafterEaveAtRoofXPos + ctRafterXPos
                ctYPos = _Origin_mm.Y
                If dblRoofPitch_radians = 0 Then
                    ctRafterXPos = rafterSectionDepth_mm
                Else
                    ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                    ctRafterXPos = ctRafterXPos + Math.Tan(dblRoofPitch_radians) * rightWallColumnSectionDepth_mm
                End If
                ctFace1RafterYPos = ctFace1RafterEaveAtRoofXPos + ctRafterXPos
                ctYPos = _Origin_mm.Y + _width_mm


                ' Passed in order: origin, left and right column names, a zero, the two seat
                ' heights, the near and far wall lines in Y, the rafter name, the two interior
                ' heights, the two ctFace…EaveAtRoofXPos values, then each side's origin Y paired
                ' with its interior position.
                _buildingBays.UpdateBaySupports(lastFrame, _
                                                _Origin_mm, _
                                                leftWallColumnSectionName, _
                                                rightWallColumnSectionName, _
                                                0, _
                                                ctFace3RafterYPos, _
                                                ctFace1RafterYPos, _
                                                _Origin_mm.Y, _
                                                _Origin_mm.Y + _width_mm, _
                                                rafterSectionName, _
                                                Face3RafterInteriorAtRoofZPos_mm, _
                                                Face1RafterInteriorAtRoofZPos_mm, _
                                                ctFace3RafterEaveAtRoofXPos, _
                                                ctFace1RafterEaveAtRoofXPos, _
                                                _Origin_mm.Y, _
                                                ctFace3RafterInteriorAtRoofXPos, _
                                                ctBayOriginYPos, _
                                                ctFace1RafterInteriorAtRoofXPos)


            Case BuildingDimensions.RoofTypes.MonoPitched
                Dim ctRafterXPos, ctFace3RafterYPos, ctFace1RafterYPos As Double
                Dim dblRoofPitch_radians As Double = myBuildingDimensions.RoofPitch_degrees * (Math.PI / 180.0)
                Dim ctNumerator As Double
                ' The low side's height within the bay is the parent's wall height less the roof
                ' offset, raised by tan(pitch) over the Face3 offset; the high side's is the apex
                ' less the roof offset, lowered by tan(pitch) over the Face1 offset.
                Dim ctFace3OffsetFromRoofYPos_mm As Double = Math.Tan(dblRoofPitch_radians) * myBuildingDimensions.OffsetFromFace3_mm
                Dim ctFace3WallHeightWithinBay_mm As Double = myBuildingDimensions.WallHeight_mm - myBuildingDimensions.OffsetFromRoof_mm + ctFace3OffsetFromRoofYPos_mm
                Dim ctFace1OffsetFromRoofYPos_mm As Double = Math.Tan(dblRoofPitch_radians) * myBuildingDimensions.OffsetFromFace1_mm
                Dim ctFace1WallHeightWithinBay_mm As Double = _apexHeight_mm - myBuildingDimensions.OffsetFromRoof_mm - ctFace1OffsetFromRoofYPos_mm
                Dim ctXPos As Double = _Origin_mm.Y
                ' The height difference over tan(pitch) is the horizontal span between the two,
                ' added to origin Y. Example: wall 5000, apex 7000, roof offset 300 and face
                ' offsets 541 at 10 degrees give 4795.4 and 6604.6, a difference of 1809.2 and a
                ' span of about 10262 mm.
                Dim ctRelativeBayWidth_mm As Double = ctFace1WallHeightWithinBay_mm - ctFace3WallHeightWithinBay_mm
                ctNumerator = ctRelativeBayWidth_mm / Math.Tan(dblRoofPitch_radians)
                Dim ctFace3InteriorRafterAtRoofXPos As Double = ctXPos + ctNumerator


                If dblRoofPitch_radians = 0 Then
                    ctRafterXPos = rafterSectionDepth_mm
                Else
                    ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                    ctRafterXPos = ctRafterXPos + Math.Tan(dblRoofPitch_radians) * leftWallColumnSectionDepth_mm
                End If
                ctFace3RafterYPos = ctFace3WallHeightWithinBay_mm + ctRafterXPos
                Dim ctYPos As Double = _Origin_mm.Y
                If dblRoofPitch_radians = 0 Then
                    ctRafterXPos = rafterSectionDepth_mm
                Else
                    ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                    ' On the high side the half-column term is subtracted, whereas the flat and
                    ' duo-pitched cases add it.
                    ctRafterXPos = ctRafterXPos - Math.Tan(dblRoofPitch_radians) * rightWallColumnSectionDepth_mm
                End If
                ctFace1RafterYPos = ctFace1WallHeightWithinBay_mm + ctRafterXPos
                ctYPos = _Origin_mm.Y + _width_mm

                _buildingBays.UpdateBaySupports(lastFrame, _
                                                _Origin_mm, _
                                                leftWallColumnSectionName, _
                                                rightWallColumnSectionName, _
                                                0, _
                                                ctFace3RafterYPos, _
                                                ctFace1RafterYPos, _
                                                _Origin_mm.Y, _
                                                _Origin_mm.Y + _width_mm, _
                                                rafterSectionName, _
                                                ctFace1WallHeightWithinBay_mm, _
                                                ctFace3WallHeightWithinBay_mm, _
                                                _Origin_mm.Y, _
                                                ctFace3InteriorRafterAtRoofXPos)

            Case BuildingDimensions.RoofTypes.DuoPitched
                Dim ctRafterXPos, ctFace3RafterYPos, ctFace1RafterYPos As Double
                Dim ctRoofHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                ' Follows the flat-roof derivation, but each side uses its own pitch, Face3 on the
                ' near side and Face1 on the far side, for both the vertical roof offset and the
                ' runs.
                Dim dblFace3RoofPitch_radians As Double = myBuildingDimensions.Face3RoofPitch_degrees * (Math.PI / 180.0)
                Dim ctFace3InteriorRafterAtRoofZPos_mm As Double = _apexHeight_mm - myBuildingDimensions.OffsetFromRoof_mm / Math.Cos(dblFace3RoofPitch_radians)
                Dim ctBayOriginYPos As Double = _Origin_mm.Y
                Dim ctNumerator As Double = ctRoofHeightOfSlope_mm / Math.Tan(dblFace3RoofPitch_radians)
                ' ctBayWidth is the run from the Face3 interior face to the ridge: the full slope
                ' run less the Face3 offset.
                Dim ctBayWidth As Double = ctNumerator - myBuildingDimensions.OffsetFromFace3_mm
                Dim ctRafterHeightDifference_mm As Double = Math.Tan(dblFace3RoofPitch_radians) * ctBayWidth
                Dim ctFace3RafterEaveAtRoofXPos As Double = ctFace3InteriorRafterAtRoofZPos_mm - ctRafterHeightDifference_mm
                Dim ctRoofHeightOfSlopeBetween_mm As Double = ctFace3InteriorRafterAtRoofZPos_mm - ctFace3RafterEaveAtRoofXPos
                Dim ctFace3InteriorRafterAtRoofXPos As Double = ctBayOriginYPos + ctRoofHeightOfSlopeBetween_mm / Math.Tan(dblFace3RoofPitch_radians)


                Dim dblFace1RoofPitch_radians As Double = myBuildingDimensions.Face1RoofPitch_degrees * (Math.PI / 180.0)
                Dim ctFace1InteriorRafterAtRoofZPos_mm As Double = _apexHeight_mm - myBuildingDimensions.OffsetFromRoof_mm / Math.Cos(dblFace1RoofPitch_radians)
                ' The far side is measured inward from origin Y plus width, so its interior
                ' position is subtracted.
                ctBayOriginYPos = _Origin_mm.Y + _width_mm
                ctNumerator = ctRoofHeightOfSlope_mm / Math.Tan(dblFace1RoofPitch_radians)
                ctBayWidth = ctNumerator - myBuildingDimensions.OffsetFromFace1_mm
                ctRafterHeightDifference_mm = Math.Tan(dblFace1RoofPitch_radians) * ctBayWidth
                Dim ctFace1RafterEaveAtRoofXPos As Double = ctFace1InteriorRafterAtRoofZPos_mm - ctRafterHeightDifference_mm
                ctRoofHeightOfSlopeBetween_mm = ctFace1InteriorRafterAtRoofZPos_mm - ctFace1RafterEaveAtRoofXPos
                Dim ctFace1InteriorRafterAtRoofXPos As Double = ctBayOriginYPos - ctRoofHeightOfSlopeBetween_mm / Math.Tan(dblFace1RoofPitch_radians)

                Dim ctXPos As Double = 0
                ' Seat offsets as in the flat case, each with its own side's pitch and column
                ' half-depth.
                ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblFace3RoofPitch_radians)
                ctRafterXPos = ctRafterXPos + Math.Tan(dblFace3RoofPitch_radians) * leftWallColumnSectionDepth_mm
                ctFace3RafterYPos = ctFace3RafterEaveAtRoofXPos + ctRafterXPos
                Dim ctYPos As Double = _Origin_mm.Y
                ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblFace1RoofPitch_radians)
                ctRafterXPos = ctRafterXPos + Math.Tan(dblFace1RoofPitch_radians) * rightWallColumnSectionDepth_mm
                ctFace1RafterYPos = ctFace1RafterEaveAtRoofXPos + ctRafterXPos
                ctYPos = _Origin_mm.Y + _width_mm

                _buildingBays.UpdateBaySupports(lastFrame, _
                                                _Origin_mm, _
                                                leftWallColumnSectionName, _
                                                rightWallColumnSectionName, _
                                                0, _
                                                ctFace3RafterYPos, _
                                                ctFace1RafterYPos, _
                                                _Origin_mm.Y, _
                                                _Origin_mm.Y + _width_mm, _
                                                rafterSectionName, _
                                                ctFace3InteriorRafterAtRoofZPos_mm, ctFace1InteriorRafterAtRoofZPos_mm, _
                                                ctFace3RafterEaveAtRoofXPos, ctFace1RafterEaveAtRoofXPos, _
                                                _Origin_mm.Y, ctFace3InteriorRafterAtRoofXPos, _
                                                ctBayOriginYPos, ctFace1InteriorRafterAtRoofXPos)

            Case BuildingDimensions.RoofTypes.Hipped
                Dim ctXPos, ctYPos As Double
                Dim ctRafterXPos, ctFace2RafterYPos, ctFace4RafterYPos, ctRoofFace1RafterYPos, ctRoofFace3RafterYPos As Double
                Dim ctOuterWallColumnSectionName As String = myBuildingDimensions.OuterWallColumnSectionName
                ' The end faces always take the outer column: its half-depth sets the Face2 and
                ' Face4 seat offset, and the parent's outer column name is passed twice, once per
                ' end.
                Dim ctOuterWallColumnSectionDepth_mm As Single = OuterWallColumnSectionDepth / 2
                Dim ctRoofHeightOfSlope_mm As Double = _apexHeight_mm - myBuildingDimensions.WallHeight_mm
                ' One hipped pitch serves all four slopes, so one run (ctBayWidth) and one ridge
                ' interior height are shared; each face subtracts its own offset to get its
                ' interior height near the eaves.
                Dim dblRoofPitch_radians As Double = myBuildingDimensions.HippedRoofPitch_degrees * (Math.PI / 180.0)
                Dim ctOffsetFromRoof_mm As Double = myBuildingDimensions.OffsetFromRoof_mm / Math.Cos(dblRoofPitch_radians)
                Dim ctLeftRafterInteriorAtRoofZPos_mm As Double = _apexHeight_mm - ctOffsetFromRoof_mm
                Dim ctBayWidth As Double = ctRoofHeightOfSlope_mm / Math.Tan(dblRoofPitch_radians)

                Dim ctRafterOffset_mm As Double = myBuildingDimensions.OffsetFromFace4_mm
                Dim ctRelativeBayWidth_mm As Double = ctBayWidth - ctRafterOffset_mm
                Dim ctRafterHeightDifference_mm As Double = Math.Tan(dblRoofPitch_radians) * ctRelativeBayWidth_mm
                Dim ctFace4HippedRafterInterAtRoofZPos As Double = ctLeftRafterInteriorAtRoofZPos_mm - ctRafterHeightDifference_mm

                ctRafterOffset_mm = myBuildingDimensions.OffsetFromFace2_mm
                ctRelativeBayWidth_mm = ctBayWidth - ctRafterOffset_mm
                ctRafterHeightDifference_mm = Math.Tan(dblRoofPitch_radians) * ctRelativeBayWidth_mm
                Dim ctFace2HippedRafterInterAtRoofZPos As Double = ctLeftRafterInteriorAtRoofZPos_mm - ctRafterHeightDifference_mm

                ctRafterOffset_mm = myBuildingDimensions.OffsetFromFace3_mm
                ctRelativeBayWidth_mm = ctBayWidth - ctRafterOffset_mm
                ctRafterHeightDifference_mm = Math.Tan(dblRoofPitch_radians) * ctRelativeBayWidth_mm
                Dim ctFace3HippedRafterInterAtRoofZPos As Double = ctLeftRafterInteriorAtRoofZPos_mm - ctRafterHeightDifference_mm

                ctRafterOffset_mm = myBuildingDimensions.OffsetFromFace1_mm
                ctRelativeBayWidth_mm = ctBayWidth - ctRafterOffset_mm
                ctRafterHeightDifference_mm = Math.Tan(dblRoofPitch_radians) * ctRelativeBayWidth_mm
                Dim ctFace1HippedRafterInterAtRoofZPos As Double = ctLeftRafterInteriorAtRoofZPos_mm - ctRafterHeightDifference_mm

                ctXPos = 0
                ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                ' Both ends share this offset because they share the outer column.
                ctRafterXPos = ctRafterXPos + Math.Tan(dblRoofPitch_radians) * ctOuterWallColumnSectionDepth_mm
                ctFace2RafterYPos = ctFace2HippedRafterInterAtRoofZPos + ctRafterXPos
                ctYPos = _Origin_mm.X + _length_mm
                ctFace4RafterYPos = ctFace4HippedRafterInterAtRoofZPos + ctRafterXPos
                ctYPos = _Origin_mm.X

                ' The sides across the width use the handed column depths, left for Face3 and
                ' right for Face1.
                ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                ctRafterXPos = ctRafterXPos + Math.Tan(dblRoofPitch_radians) * leftWallColumnSectionDepth_mm
                ctRoofFace3RafterYPos = ctFace3HippedRafterInterAtRoofZPos + ctRafterXPos
                ctYPos = _Origin_mm.Y
                ctRafterXPos = rafterSectionDepth_mm / Math.Cos(dblRoofPitch_radians)
                ctRafterXPos = ctRafterXPos + Math.Tan(dblRoofPitch_radians) * rightWallColumnSectionDepth_mm
                ctRoofFace1RafterYPos = ctFace1HippedRafterInterAtRoofZPos + ctRafterXPos
                ctYPos = _Origin_mm.Y + _width_mm

                ' Each seat height is passed with its wall line: Face3 with origin Y, Face1 with
                ' origin Y plus width, Face4 with origin X, Face2 with origin X plus length; the
                ' call ends with the ridge interior height and the Face3 interior height.
                _buildingBays.UpdateHippedRoofBaySupports(lastFrame, _
                                                    _Origin_mm, _
                                                    leftWallColumnSectionName, rightWallColumnSectionName, _
                                                    ctOuterWallColumnSectionName, ctOuterWallColumnSectionName, _
                                                    0, _
                                                    ctRoofFace3RafterYPos, _Origin_mm.Y, _
                                                    ctRoofFace1RafterYPos, _Origin_mm.Y + _width_mm, _
                                                    ctFace4RafterYPos, _Origin_mm.X, _
                                                    ctFace2RafterYPos, _Origin_mm.X + _length_mm, _
                                                    rafterSectionName, _
                                                    ctLeftRafterInteriorAtRoofZPos_mm, ctFace3HippedRafterInterAtRoofZPos)

        End Select
    End Sub

    ''' <summary>
    ''' Piecewise height above the eaves along the length, with x measured from the frame's start
    ''' rather than origin X: rising at tan(pitch) over the first safetyOffset_mm, level in the
    ''' middle, and falling mirror-wise over the last stretch. Example with a 3000 mm offset and a
    ''' 30000 mm length: x = 1000 and x = 29000 both give tan(pitch) × 1000, while x = 3000 exactly
    ''' falls to the level case.
    ''' </summary>
    Public Function HipZIntersectFromX_mm(ByVal x As Double) As Double
        Dim safetyOffset_mm As Double 'The position within the roof plane of the safety line from the corner.
        safetyOffset_mm = HippedRoofSlopeDistanceAlongOnPlan_mm
        If x < safetyOffset_mm Then Return Math.Tan(HippedRoofPitch_radians) * x
        If x > _length_mm - safetyOffset_mm Then
            Dim offset_mm As Double = _length_mm - x
            Return Math.Tan(HippedRoofPitch_radians) * offset_mm
        End If
        Return HippedRoofHeightOfSlope_mm
    End Function

#End Region

End Class
