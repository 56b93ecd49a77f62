Imports System.ComponentModel
Imports System.Drawing
Imports System.Xml.Serialization
Imports TallaTra.Drawing

Public Class BayPurlin
  ''' <summary>
  ''' The owner is kept untyped, but UpdateParentDependentProperties casts it straight to BayPurlins
  ''' with DirectCast, so assigning anything other than a BayPurlins or Nothing raises an
  ''' InvalidCastException there.
  ''' </summary>
  Private _parent As Object = Nothing
  Private _parentBayPurlins As BayPurlins
  ''' <summary>
  ''' _span1Bay is the bay whose purlin list holds this purlin. _span2Bay is chosen by GetSpan2Bay
  ''' from the span type in force when the owner was set, and it is not refreshed when SpanType
  ''' changes later.
  ''' </summary>
  Private _span1Bay As Bay
  Private _span2Bay As Bay
  ''' <summary>
  ''' The remaining owner references are filled one level at a time; from the first level whose
  ''' Parent is missing upward, they keep whatever they held before.
  ''' </summary>
  Private _parentBays As Bays
  Private _parentBuildingBays As BuildingBays
  Private _parentFrame As BuildingDimensionsFrame
  Private _parentFrames As BuildingDimensionsFrames
  Private _parentBuildingDimensions As BuildingDimensions

  ''' <summary>
  ''' Copied from the owning Bays. True makes every placement and measurement work on Y coordinates
  ''' and False makes it work on X coordinates.
  ''' </summary>
  Private _isAlongTheBuildingBays As Boolean
  ''' <summary>
  ''' The slope figures are computed only at the innermost level of UpdateParentDependentProperties,
  ''' so they stay 0 until the chain reaches BuildingDimensions. The members that scale by
  ''' _baySlope_cos rely on them having been set.
  ''' </summary>
  Private _baySlope_degrees As Double
  Private _baySlope_radians As Double
  Private _baySlope_cos As Double
  Private _baySlope_sin As Double
  Private _baySlope_tan As Double

  ''' <summary>
  ''' Copies of Span1Bay's apex and eaves positions, taken when the owner is set. Purlins along the
  ''' bays use the Y set and purlins across the bays use the X set.
  ''' </summary>
  Private _leftHandApexY_mm As Double
  Private _rightHandApexY_mm As Double
  Private _leftHandEavesY_mm As Double
  Private _rightHandEavesY_mm As Double
  Private _leftHandApexX_mm As Double
  Private _rightHandApexX_mm As Double
  Private _leftHandEavesX_mm As Double
  Private _rightHandEavesX_mm As Double

  Private _memberID As String
  Private _systemType As SystemTypes = SystemTypes.SingleSpanLengths
  ''' <summary>
  ''' Number of bays the run covers, counted from _startBayIndex: with start 2 and 3 spans the run
  ''' ends in bay 4. BayLocation, SleevedToPreviousBayPurlin and the snow drift checks derive their
  ''' end indices from it.
  ''' </summary>
  Private _numberOfBaySpans As Integer = 1
  Private _baySpan As Integer
  ''' <summary>
  ''' The span type now in use. Before each placement the run-update methods go back to
  ''' _initialSpanType, and they drop a double span to SingleSpan when it cannot be placed as a
  ''' double span.
  ''' </summary>
  Private _spanType As SpanTypes = SpanTypes.DoubleSpan
  Private _initialSpanType As SpanTypes
  Private _startBaySpanType As SpanTypes = SpanTypes.SingleSpan
  ''' <summary>
  ''' A purlin belongs to a run when both its start bay index and its start purlin ID match. The
  ''' run-update methods, StartPurlin and the section search all compare exactly these two values.
  ''' </summary>
  Private _startBayIndex As Integer
  Private _startPurlinID As String
  Private _bayPosition As BayPositions
  ''' <summary>
  ''' With _bayPosition, these say where the purlin sits. PositionFromX/Y recompute _distanceFrom_mm
  ''' from the coordinates actually reached, rather than keeping the value as it was typed.
  ''' </summary>
  Private _distanceFromType As DistanceFromTypes = DistanceFromTypes.ApexToEavesOnSlope
  Private _distanceFrom_mm As Double
  ''' <summary>
  ''' Outcome of the last placement that a run-update method made for this purlin.
  ''' </summary>
  Private _distanceFromValid As Boolean
  ''' <summary>
  ''' Divisors of the span for the deflection checks: a 6000 mm span allows 6000 / 180 = 33.3 mm
  ''' downward and 6000 / 150 = 40 mm upward with these defaults.
  ''' </summary>
  Private _deflectionLimit_Downward As Integer = 180
  Private _deflectionLimit_Upward As Integer = 150
  ''' <summary>
  ''' When set, the section search keeps only sections whose depth is exactly
  ''' _restrictToSectionDepth mm.
  ''' </summary>
  Private _restrictSectionSelection As Boolean
  Private _restrictToSectionDepth As Integer
  ''' <summary>
  ''' Unfactored pressures for this purlin. UpdateAppliedLoads overwrites the wind pressure and wind
  ''' uplift values with the worst case over the faces.
  ''' </summary>
  Private _unfactoredDeadLoad_kNm2 As Double
  Private _unfactoredServiceLoad_kNm2 As Double
  Private _unfactoredSuperimposedLoad_kNm2 As Double
  Private _unfactoredWindPressureLoad_kNm2 As Double
  Private _unfactoredWindUpliftLoad_kNm2 As Double
  Private _unfactoredSnowDriftAlongLoad_kNm2 As Double
  Private _snowDriftAlongLength_m As Double

  ''' <summary>
  ''' Starts empty so that the first assignment of a real name counts as a change and looks the
  ''' section up.
  ''' </summary>
  Private _selectedSectionName As String = ""
  Private _selectedNumberOfRestraints As Integer
  ''' <summary>
  ''' Positions of the purlin's two ends, written by PositionFromX/Y. The cover zone, the spans and
  ''' the support look-ups all start from them.
  ''' </summary>
  Private _startCoordinates_mm As Point3DR
  Private _endCoordinates_mm As Point3DR
  ''' <summary>
  ''' Decides which of the two computed support points becomes the start in PositionFromX/Y.
  ''' </summary>
  Private _backOfWebFacingApex As Boolean = False
  Private _restraintType As String
  ''' <summary>
  ''' Dead-load factor of the worst downward combination found by UpdateAppliedLoads. It is passed
  ''' into each downward capacity call.
  ''' </summary>
  Private _criticalDeadLoadFactor As Double

  ''' <summary>
  ''' Greatest combined loads found by UpdateAppliedLoads. Each check routine compares the factored
  ''' pair with the capacities it computes.
  ''' </summary>
  Private _worstCaseAppliedLoadCombination_Unfactored_Downward_kNm2 As Double
  Private _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 As Double
  Private _worstCaseAppliedLoadCombination_Unfactored_Upward_kNm2 As Double
  Private _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 As Double

  ''' <summary>
  ''' Written by whichever check routine ran last. The applied/capacity ratio properties divide by
  ''' these values.
  ''' </summary>
  Private _ultimateCapacity_Downward_kNm2 As Double
  Private _ultimateCapacity_Upward_kNm2 As Double

  Private _deflection_Downward_mm As Double
  Private _deflection_UpwardWindPressure_mm As Double
  Private _deflection_UpwardWindSuction_mm As Double
  ''' <summary>
  ''' Snow drift applied/capacity ratios for the two spans beside the purlin. A check routine zeroes
  ''' the ratio of any span this bay's purlin does not take.
  ''' </summary>
  Private _spanX_AppliedCapacity_SnowDriftAlong_Ratio As Double
  Private _spanY_AppliedCapacity_SnowDriftAlong_Ratio As Double

  ''' <summary>
  ''' _sectionCondition collects failure flags with Or, so it equals Passed only when no check set a
  ''' flag. _sectionFailed follows it after a selection or an update.
  ''' </summary>
  Private _sectionFailed As Boolean
  Private _sectionCondition As SectionConditions = SectionConditions.Passed
  Private _rafterStay As Boolean = False
  ''' <summary>
  ''' Rebuilt by each UpdateAppliedLoads with one entry per load factor. The entries are read back
  ''' by load factor reference when combinations are totalled.
  ''' </summary>
  Private _bayPurlinAppliedLoads As BayPurlinAppliedLoads
  Private _selectedSection As Solrorel.Sections.MultibeamSection
  ''' <summary>
  ''' Span1Bay's index, copied when the owner is set. The snow drift checks and
  ''' SleevedToPreviousBayPurlin compare it with the run's start and end indices.
  ''' </summary>
  Private _bayIndex As Integer

  <XmlIgnoreAttribute()> _
  Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal Value As Object)
      ' Owners are compared by reference, so assigning the same owner again does not refresh the
      ' cached geometry. Call UpdateParentDependentProperties directly after the owner's frame or
      ' bays change.
      If Not Value Is _parent Then
        _parent = Value
        UpdateParentDependentProperties()
      End If
    End Set
  End Property
  ''' <summary>
  ''' Walks up the owner chain one level at a time and stops at the first Nothing parent, so a
  ''' purlin with an incomplete chain has only part of its caches filled. Each level is cast with
  ''' DirectCast, so every owner must be of the expected type. The apex and eaves positions come
  ''' from the first bay. The slope figures are computed last because they need both the frame and
  ''' the building dimensions.
  ''' </summary>
  Public Sub UpdateParentDependentProperties()
    If Not _parent Is Nothing Then
      _parentBayPurlins = DirectCast(_parent, BayPurlins)
      If Not _parentBayPurlins.Parent Is Nothing Then
        _span1Bay = DirectCast(_parentBayPurlins.Parent, Bay)
        If Not _span1Bay.Parent Is Nothing Then
          ' These copies are taken only when the bay itself has an owner; a bay with no owner
          ' leaves them as they were.
          _bayIndex = _span1Bay.Index
          _leftHandApexY_mm = Span1Bay.LeftHandApexY_mm
          _rightHandApexY_mm = Span1Bay.RightHandApexY_mm
          _leftHandEavesY_mm = Span1Bay.LeftHandEavesY_mm
          _rightHandEavesY_mm = Span1Bay.RightHandEavesY_mm

          _leftHandApexX_mm = Span1Bay.LeftHandApexX_mm
          _rightHandApexX_mm = Span1Bay.RightHandApexX_mm
          _leftHandEavesX_mm = Span1Bay.LeftHandEavesX_mm
          _rightHandEavesX_mm = Span1Bay.RightHandEavesX_mm

          ' _parentBays must be set before GetSpan2Bay runs, because GetSpan2Bay reads its count
          ' and its items.
          _parentBays = DirectCast(_span1Bay.Parent, Bays)
          _isAlongTheBuildingBays = _parentBays.IsAlongTheBuildingBays
          ' GetSpan2Bay reads _spanType as it stands now, so SpanType has to be set before the
          ' owner is assigned for a double span to pick up the next bay.
          _span2Bay = GetSpan2Bay()

          If Not _parentBays.Parent Is Nothing Then
            _parentBuildingBays = DirectCast(_parentBays.Parent, BuildingBays)
            If Not _parentBuildingBays.Parent Is Nothing Then
              _parentFrame = DirectCast(_parentBuildingBays.Parent, BuildingDimensionsFrame)
              If Not _parentFrame.Parent Is Nothing Then
                _parentFrames = DirectCast(_parentFrame.Parent, BuildingDimensionsFrames)
                If Not _parentFrames.Parent Is Nothing Then
                  _parentBuildingDimensions = DirectCast(_parentFrames.Parent, BuildingDimensions)
                  ' For duo-pitched roofs GetBaySlope_degrees also reads _bayPosition, so the
                  ' slope belongs to the side the purlin was on when this ran. A later placement
                  ' that switches side does not recompute it.
                  _baySlope_degrees = GetBaySlope_degrees()
                  ' e.g. 10 degrees gives 0.174533 rad, cos 0.984808, sin 0.173648 and tan
                  ' 0.176327.
                  _baySlope_radians = _baySlope_degrees * (Math.PI / 180.0)
                  _baySlope_cos = Math.Cos(_baySlope_radians)
                  _baySlope_sin = Math.Sin(_baySlope_radians)
                  _baySlope_tan = Math.Tan(_baySlope_radians)
                End If
              End If
            End If
          End If
        End If
      End If
    End If
  End Sub
  <XmlIgnoreAttribute()> _
  Public ReadOnly Property ParentBayPurlins() As BayPurlins
    Get
      Return _parentBayPurlins
    End Get
  End Property
  <XmlIgnoreAttribute()> _
  Public ReadOnly Property ParentBays() As Bays
    Get
      Return _parentBays
    End Get
  End Property
  <XmlIgnoreAttribute()> _
  Public ReadOnly Property BuildingBays() As BuildingBays
    Get
      Return _parentBuildingBays
    End Get
  End Property
  <XmlIgnoreAttribute()> _
  Public ReadOnly Property Frame() As BuildingDimensionsFrame
    Get
      Return _parentFrame
    End Get
  End Property
  <XmlIgnoreAttribute()> _
  Public ReadOnly Property Frames() As BuildingDimensionsFrames
    Get
      Return _parentFrames
    End Get
  End Property
  <XmlIgnoreAttribute()> _
  Public ReadOnly Property ParentBuildingDimensions() As BuildingDimensions
    Get
      Return _parentBuildingDimensions
    End Get
  End Property

  Public Property MemberID() As String
    Get
      Return _memberID
    End Get
    Set(ByVal Value As String)
      _memberID = Value
    End Set
  End Property
  Public Property SystemType() As SystemTypes
    Get
      Return _systemType
    End Get
    Set(ByVal Value As SystemTypes)
      ' With an owner, the new value goes to every purlin of the run through
      ' UpdatePurlinRun_SystemType, this one included because it matches its own run keys. Without
      ' an owner, only the field changes.
      If Value <> _systemType Then
        If Not _parent Is Nothing Then
          UpdatePurlinRun_SystemType(Value)
        Else
          _systemType = Value
        End If
      End If
    End Set
  End Property
  ''' <summary>
  ''' Sets only this purlin. The run update calls this method instead of the property so that the
  ''' change does not fan out again.
  ''' </summary>
  Public Sub SetSystemType(ByVal systemType As SystemTypes)
    _systemType = systemType
  End Sub

  <TypeConverter(GetType(NumberOfBaySpansConverter))> _
  Public Property NumberOfBaySpans() As Integer
    Get
      Return _numberOfBaySpans
    End Get
    Set(ByVal Value As Integer)
      ' Same pattern as SystemType: a purlin with an owner updates the whole run, and one without
      ' an owner updates only itself.
      If Value <> _numberOfBaySpans Then
        If Not _parent Is Nothing Then
          UpdatePurlinRun_NumberOfBaySpans(Value)
        Else
          _numberOfBaySpans = Value
        End If
      End If
    End Set
  End Property
  ''' <summary>
  ''' Single-purlin setter, used by UpdatePurlinRun_NumberOfBaySpans to avoid calling the property
  ''' again.
  ''' </summary>
  Public Sub SetNumberOfBaySpans(ByVal numberOfBaySpans As Integer)
    _numberOfBaySpans = numberOfBaySpans
  End Sub

  Public Property BaySpan() As Integer
    Get
      Return _baySpan
    End Get
    Set(ByVal Value As Integer)
      _baySpan = Value
    End Set
  End Property
  Public Property SpanType() As SpanTypes
    Get
      Return _spanType
    End Get
    Set(ByVal Value As SpanTypes)
      _spanType = Value
    End Set
  End Property
  Public Property InitialSpanType() As SpanTypes
    Get
      Return _initialSpanType
    End Get
    Set(ByVal Value As SpanTypes)
      _initialSpanType = Value
    End Set
  End Property
  Public Property StartBaySpanType() As SpanTypes
    Get
      Return _startBaySpanType
    End Get
    Set(ByVal Value As SpanTypes)
      _startBaySpanType = Value
    End Set
  End Property
  Public Property StartBayIndex() As Integer
    Get
      Return _startBayIndex
    End Get
    Set(ByVal Value As Integer)
      _startBayIndex = Value
    End Set
  End Property
  Public Property StartPurlinID() As String
    Get
      Return _startPurlinID
    End Get
    Set(ByVal Value As String)
      _startPurlinID = Value
    End Set
  End Property
  ''' <summary>
  ''' Looks up the run's first purlin by bay index and by ID among the owning bays. It needs an
  ''' owner chain and a start bay index within range.
  ''' </summary>
  Public ReadOnly Property StartPurlin() As BayPurlin
    Get
      Dim bayPurlins As BayPurlins = _parentBays.Item(_startBayIndex).BayPurlins
      Return bayPurlins.Item(_startPurlinID)
    End Get
  End Property

  Public Property BayPosition() As BayPositions
    Get
      Return _bayPosition
    End Get
    Set(ByVal Value As BayPositions)
      ' A purlin with an owner is placed again, together with its whole run, using the new side
      ' and the current distance settings. The side stored afterwards is the one PositionFromX/Y
      ' reads off the resulting coordinates, which can differ from Value.
      If Value <> _bayPosition Then
        If _parent Is Nothing Then
          _bayPosition = Value
        Else
          UpdatePurlinRun_PositionFromDistance(Value, _distanceFromType, _distanceFrom_mm)
        End If
      End If
    End Set
  End Property
  Public Property DistanceFromType() As DistanceFromTypes
    Get
      Return _distanceFromType
    End Get
    Set(ByVal Value As DistanceFromTypes)
      ' Places the run again with the new distance type. The distance number is kept, so it is now
      ' measured from the new reference line.
      If Value <> _distanceFromType Then
        If _parent Is Nothing Then
          _distanceFromType = Value
        Else
          UpdatePurlinRun_PositionFromDistance(_bayPosition, Value, _distanceFrom_mm)
        End If
      End If
    End Set
  End Property
  Public Property DistanceFrom_mm() As Double
    Get
      Return _distanceFrom_mm
    End Get
    Set(ByVal Value As Double)
      ' Places the run again at the new distance. If any member cannot be placed, the run goes
      ' back to its old distance.
      If Value <> _distanceFrom_mm Then
        If _parent Is Nothing Then
          _distanceFrom_mm = Value
        Else
          UpdatePurlinRun_PositionFromDistance(_bayPosition, _distanceFromType, Value)
        End If
      End If
    End Set
  End Property
  Public Property DistanceFromValid() As Boolean
    Get
      Return _distanceFromValid
    End Get
    Set(ByVal Value As Boolean)
      _distanceFromValid = Value
    End Set
  End Property
  Public Property DeflectionLimit_Downward() As Integer
    Get
      Return _deflectionLimit_Downward
    End Get
    Set(ByVal Value As Integer)
      _deflectionLimit_Downward = Value
    End Set
  End Property
  Public Property DeflectionLimit_Upward() As Integer
    Get
      Return _deflectionLimit_Upward
    End Get
    Set(ByVal Value As Integer)
      _deflectionLimit_Upward = Value
    End Set
  End Property
  Public Property RestrictSectionSelection() As Boolean
    Get
      Return _restrictSectionSelection
    End Get
    Set(ByVal Value As Boolean)
      _restrictSectionSelection = Value
    End Set
  End Property
  Public Property RestrictToSectionDepth() As Integer
    Get
      Return _restrictToSectionDepth
    End Get
    Set(ByVal Value As Integer)
      _restrictToSectionDepth = Value
    End Set
  End Property
  Public Property UnfactoredDeadLoad_kNm2() As Double
    Get
      Return _unfactoredDeadLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredDeadLoad_kNm2 = Value
    End Set
  End Property
  Public Property UnfactoredServiceLoad_kNm2() As Double
    Get
      Return _unfactoredServiceLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredServiceLoad_kNm2 = Value
    End Set
  End Property
  Public Property UnfactoredSuperimposedLoad_kNm2() As Double
    Get
      Return _unfactoredSuperimposedLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredSuperimposedLoad_kNm2 = Value
    End Set
  End Property
  Public Property UnfactoredWindPressureLoad_kNm2() As Double
    Get
      Return _unfactoredWindPressureLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredWindPressureLoad_kNm2 = Value
    End Set
  End Property
  Public Property UnfactoredWindUpliftLoad_kNm2() As Double
    Get
      Return _unfactoredWindUpliftLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredWindUpliftLoad_kNm2 = Value
    End Set
  End Property
  Public Property UnfactoredSnowDriftAlongLoad_kNm2() As Double
    Get
      Return _unfactoredSnowDriftAlongLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredSnowDriftAlongLoad_kNm2 = Value
    End Set
  End Property
  Public Property SnowDriftAlongLength_m() As Double
    Get
      Return _snowDriftAlongLength_m
    End Get
    Set(ByVal Value As Double)
      _snowDriftAlongLength_m = Value
    End Set
  End Property

  Public Property SelectedSectionName() As String
    Get
      Return _selectedSectionName
    End Get
    Set(ByVal Value As String)
      ' The catalogue lookup runs on every change. A purlin with an owner then rechecks the new
      ' section with UpdateSection, which uses the loads from the last UpdateAppliedLoads.
      If Value <> _selectedSectionName Then
        _selectedSectionName = Value
        _selectedSection = Solrorel.Sections.Sections.SharedInstance.MultibeamSections(Value)
        If Not _parent Is Nothing Then
          UpdateSection()
        End If
      End If
    End Set
  End Property
  ''' <summary>
  ''' Sets the section without running a check. DefaultSection and the SelectSection loop use it so
  ''' that the caller checks each candidate once.
  ''' </summary>
  Public Sub SetSectionName(ByVal Value As String)
    _selectedSectionName = Value
    _selectedSection = Solrorel.Sections.Sections.SharedInstance.MultibeamSections(Value)
  End Sub
  Public ReadOnly Property SelectedSection() As TallaTra.Solrorel.Sections.MultibeamSection
    Get
      Return _selectedSection
    End Get
  End Property
  <TypeConverter(GetType(SelectedNumberOfRestraintsConverter))> _
  Public Property SelectedNumberOfRestraints() As Integer
    Get
      Return _selectedNumberOfRestraints
    End Get
    Set(ByVal Value As Integer)
      _selectedNumberOfRestraints = Value
    End Set
  End Property
  Public ReadOnly Property SelectedNumberOfRestraintsText() As String
    Get
      ' Values other than -1 to 2 fall out of the Select, and the property then returns Nothing.
      Select Case _selectedNumberOfRestraints
        Case -1 : Return "Contact Solrorel"
        Case 0 : Return "No ties required"
        Case 1 : Return "Mid span"
        Case 2 : Return "Third points"
      End Select
    End Get
  End Property
  Public Property StartCoordinates_mm() As Point3DR
    Get
      Return _startCoordinates_mm
    End Get
    Set(ByVal Value As Point3DR)
      _startCoordinates_mm = Value
    End Set
  End Property
  Public Property EndCoordinates_mm() As Point3DR
    Get
      Return _endCoordinates_mm
    End Get
    Set(ByVal Value As Point3DR)
      _endCoordinates_mm = Value
    End Set
  End Property
  Public Property BackOfWebFacingApex() As Boolean
    Get
      Return _backOfWebFacingApex
    End Get
    Set(ByVal Value As Boolean)
      _backOfWebFacingApex = Value
    End Set
  End Property
  Public Property RestraintType() As String
    Get
      Return _restraintType
    End Get
    Set(ByVal Value As String)
      _restraintType = Value
    End Set
  End Property
  Public Property CriticalDeadLoadFactor() As Double
    Get
      Return _criticalDeadLoadFactor
    End Get
    Set(ByVal Value As Double)
      _criticalDeadLoadFactor = Value
    End Set
  End Property
  Public Property WorstCaseAppliedLoadCombination_Unfactored_Downward_kNm2() As Double
    Get
      Return _worstCaseAppliedLoadCombination_Unfactored_Downward_kNm2
    End Get
    Set(ByVal Value As Double)
      _worstCaseAppliedLoadCombination_Unfactored_Downward_kNm2 = Value
    End Set
  End Property
  Public Property WorstCaseAppliedLoadCombination_Factored_Downward_kNm2() As Double
    Get
      Return _worstCaseAppliedLoadCombination_Factored_Downward_kNm2
    End Get
    Set(ByVal Value As Double)
      _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 = Value
    End Set
  End Property
  Public Property WorstCaseAppliedLoadCombination_Unfactored_Upward_kNm2() As Double
    Get
      Return _worstCaseAppliedLoadCombination_Unfactored_Upward_kNm2
    End Get
    Set(ByVal Value As Double)
      _worstCaseAppliedLoadCombination_Unfactored_Upward_kNm2 = Value
    End Set
  End Property
  Public Property WorstCaseAppliedLoadCombination_Factored_Upward_kNm2() As Double
    Get
      Return _worstCaseAppliedLoadCombination_Factored_Upward_kNm2
    End Get
    Set(ByVal Value As Double)
      _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 = Value
    End Set
  End Property
  Public Property UltimateCapacity_Downward_kNm2() As Double
    Get
      Return _ultimateCapacity_Downward_kNm2
    End Get
    Set(ByVal Value As Double)
      _ultimateCapacity_Downward_kNm2 = Value
    End Set
  End Property
  Public Property UltimateCapacity_Upward_kNm2() As Double
    Get
      Return _ultimateCapacity_Upward_kNm2
    End Get
    Set(ByVal Value As Double)
      _ultimateCapacity_Upward_kNm2 = Value
    End Set
  End Property
  Public Property SpanX_AppliedCapacity_SnowDriftAlong_Ratio() As Double
    Get
      Return _spanX_AppliedCapacity_SnowDriftAlong_Ratio
    End Get
    Set(ByVal Value As Double)
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = Value
    End Set
  End Property
  Public Property SpanY_AppliedCapacity_SnowDriftAlong_Ratio() As Double
    Get
      Return _spanY_AppliedCapacity_SnowDriftAlong_Ratio
    End Get
    Set(ByVal Value As Double)
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = Value
    End Set
  End Property
  Public Property Deflection_Downward_mm() As Double
    Get
      Return _deflection_Downward_mm
    End Get
    Set(ByVal Value As Double)
      _deflection_Downward_mm = Value
    End Set
  End Property
  Public Property Deflection_UpwardWindPressure_mm() As Double
    Get
      Return _deflection_UpwardWindPressure_mm
    End Get
    Set(ByVal Value As Double)
      _deflection_UpwardWindPressure_mm = Value
    End Set
  End Property
  Public Property Deflection_UpwardWindSuction_mm() As Double
    Get
      Return _deflection_UpwardWindSuction_mm
    End Get
    Set(ByVal Value As Double)
      _deflection_UpwardWindSuction_mm = Value
    End Set
  End Property
  Public Property SectionFailed() As Boolean
    Get
      Return _sectionFailed
    End Get
    Set(ByVal Value As Boolean)
      _sectionFailed = Value
    End Set
  End Property
  <TypeConverter(GetType(SectionConditionsTypeConverter))> _
  <XmlIgnoreAttribute()> _
  Public Property SectionCondition() As SectionConditions
    Get
      Return _sectionCondition
    End Get
    Set(ByVal Value As SectionConditions)
      _sectionCondition = Value
    End Set
  End Property
  <TypeConverter(GetType(RafterStayConverter))> _
  Public Property RafterStay() As Boolean
    Get
      Return _rafterStay
    End Get
    Set(ByVal Value As Boolean)
      _rafterStay = Value
    End Set
  End Property
  Public Property BayPurlinAppliedLoads() As BayPurlinAppliedLoads
    Get
      Return _bayPurlinAppliedLoads
    End Get
    Set(ByVal Value As BayPurlinAppliedLoads)
      ' The loads collection is told its owner before it is stored, so Value must not be Nothing.
      ' UpdateAppliedLoads writes the field directly instead of using this setter.
      Value.Parent = Me
      _bayPurlinAppliedLoads = Value
    End Set
  End Property

  ''' <summary>
  ''' Each reference line comes in an on-slope form and an on-plan form. The placement code treats
  ''' both forms of a pair alike, and only Distance_mm converts its answer to the form asked for.
  ''' </summary>
  <TypeConverter(GetType(DistanceFromConverter))> _
  Public Enum DistanceFromTypes
    ApexToEavesOnSlope = 0
    EavesToApexOnSlope = 1
    SupportStartOnSlope = 2
    ApexToEavesOnPlan = 3
    EavesToApexOnPlan = 4
    SupportStartOnPlan = 5
  End Enum
  <TypeConverter(GetType(SpanTypeConverter))> _
  Public Enum SpanTypes
    DoubleSpan = 0
    SingleSpan = 1
  End Enum
  ''' <summary>
  ''' Besides choosing the check routine in SelectSection and UpdateSection, the system type drives
  ''' Sleeved, SleevedToPreviousBayPurlin and the single-span case of Span2_mm.
  ''' </summary>
  <TypeConverter(GetType(SystemTypeConverter))> _
  Public Enum SystemTypes
    DoubleSpanSleeved = 0
    SingleSpanSleeved = 1
    HeavyEndBayDoubleSpanLengths = 2
    HeavyEndBaySingleSpanLengths = 3
    SingleSpanLengths = 4
  End Enum
  <TypeConverter(GetType(BayLocationsConverter))> _
  Public Enum BayLocations
    ExternalBay = 0
    InternalBay = 1
  End Enum
  <TypeConverter(GetType(BayPositionConverter))> _
  Public Enum BayPositions
    LeftHand = 0
    RightHand = 1
  End Enum
  ''' <summary>
  ''' The check routines combine these values with Or; e.g. 5 means a downward capacity failure
  ''' together with excess downward deflection.
  ''' </summary>
  <FlagsAttribute(), TypeConverter(GetType(SectionConditionsTypeConverter))> _
  Public Enum SectionConditions
    Passed = 0
    DownwardCapacityFailure = 1
    UpwardCapacityFailure = 2
    DownwardDeflectionExceeded = 4
    UpwardWindPressureDeflectionExceeded = 8
    UpwardWindSuctionDeflectionExceeded = 16
    NotPracticalSpan = 32
  End Enum
  ''' <summary>
  ''' Position of this purlin in the owning purlin list, so it needs an owner.
  ''' </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _parentBayPurlins.IndexOf(Me)
    End Get
  End Property
  ''' <summary>
  ''' Numbers runs by where they start on the cross axis. It gathers the distinct start Y (along the
  ''' bays) or start X (across) of all purlins in all bays, sorts them ascending and returns this
  ''' purlin's 1-based place. Starts of 3400, 1200 and 1200.0004 mm reduce to 1200 and 3400, so a
  ''' purlin starting at 3400 gets 2. The -1 return is reached only when no gathered value equals
  ''' this purlin's rounded start.
  ''' </summary>
  Public ReadOnly Property PurlinRunNumber() As Integer
    Get
      Dim runStartPoints As ArrayList = New ArrayList()
      Dim bay As Bay
      Dim bayPurlin As BayPurlin
      Dim testPosition As Double
      Dim alongX_mm As Integer

      'Get list of run start positions
      For Each bay In _parentBays
        For Each bayPurlin In bay.BayPurlins
          If _isAlongTheBuildingBays Then
            ' Formatting to three decimals and parsing back rounds away tiny differences, so
            ' purlins on the same line share one value. Both steps use the current culture, so the
            ' round trip stays consistent.
            testPosition = CDbl(String.Format("{0:0.000}", bayPurlin.StartCoordinates_mm.Y))
          Else
            testPosition = CDbl(String.Format("{0:0.000}", bayPurlin.StartCoordinates_mm.X))
          End If
          If Not runStartPoints.Contains(testPosition) Then runStartPoints.Add(testPosition)
        Next
      Next

      ' Sort orders the boxed Doubles ascending with their default comparer.
      runStartPoints.Sort()

      If _isAlongTheBuildingBays Then
        testPosition = CDbl(String.Format("{0:0.000}", _startCoordinates_mm.Y))
      Else
        testPosition = CDbl(String.Format("{0:0.000}", _startCoordinates_mm.X))
      End If

      For alongX_mm = 0 To runStartPoints.Count - 1
        ' The ArrayList holds boxed Doubles, so DirectCast unboxes each one for the exact
        ' comparison with the test value, which was rounded the same way.
        If DirectCast(runStartPoints.Item(alongX_mm), Double) = testPosition Then
          Return alongX_mm + 1
        End If
      Next
      Return -1
    End Get
  End Property

  Public ReadOnly Property Span1Bay() As Bay
    Get
      Return _span1Bay
    End Get
  End Property
  Public ReadOnly Property Span2Bay() As Bay
    Get
      Return _span2Bay
    End Get
  End Property

  Public ReadOnly Property BayIndex() As Integer
    Get
      Return _bayIndex
    End Get
  End Property
  ''' <summary>
  ''' The run's end index is one past its last bay. The first bay is external; so is a single-span
  ''' purlin in the last bay and a double-span purlin in the second-last bay, which covers the last
  ''' two bays. With start 0 and 5 spans the end index is 5: bay 0 is external, a single span in bay
  ''' 4 or a double span in bay 3 is external, and bay 2 is internal.
  ''' </summary>
  Public ReadOnly Property BayLocation() As BayLocations
    Get
      Dim endBayIndex As Integer = _startBayIndex + _numberOfBaySpans
      If _bayIndex = _startBayIndex _
        OrElse (_spanType = SpanTypes.SingleSpan AndAlso _bayIndex = endBayIndex - 1) _
        OrElse (_spanType = SpanTypes.DoubleSpan AndAlso _bayIndex = endBayIndex - 2) _
      Then
        Return BayLocations.ExternalBay
      End If
      Return BayLocations.InternalBay
    End Get
  End Property

  ''' <summary>
  ''' Run length between the end support and the start support found at this purlin's start
  ''' coordinate. It is measured on X for purlins along the bays and on Y for purlins across, and
  ''' both supports must be found.
  ''' </summary>
  Public ReadOnly Property TotalSpan_mm() As Double
    Get
      If _isAlongTheBuildingBays Then
        Return EndSupportingMemberAlong.StartCoordinates_mm.X - StartSupportingMemberAlong.StartCoordinates_mm.X
      Else
        Return EndSupportingMemberAcross.StartCoordinates_mm.Y - StartSupportingMemberAcross.StartCoordinates_mm.Y
      End If

    End Get
  End Property
  ''' <summary>
  ''' Length of the purlin inside its own bay. It starts from the bay size, then trims the part
  ''' before a purlin end that lies inside the bay and the part after the other end when that lies
  ''' inside it. With origin 0, size 6000 and ends at 500 and 9000 the result is 6000 - 500 = 5500.
  ''' The Else branch handles ends given the other way round and also gives 5500.
  ''' </summary>
  Public ReadOnly Property Span1_mm() As Double
    Get
      Dim rotatedBayLength_mm As Single = _span1Bay.BaySize_mm
      Dim lowEndPosition_mm As Single
      Dim highEndPosition_mm As Single
      Dim originPosition_mm As Single

      If _isAlongTheBuildingBays Then
        ' Rounding to six places before narrowing to Single drops floating noise. Single keeps
        ' about seven significant digits, so the comparisons below work at that precision.
        lowEndPosition_mm = CSng(System.Math.Round(_startCoordinates_mm.X, 6))
        highEndPosition_mm = CSng(System.Math.Round(_endCoordinates_mm.X, 6))
        originPosition_mm = _span1Bay.BayOrigin_mm.X
      Else
        lowEndPosition_mm = CSng(System.Math.Round(_startCoordinates_mm.Y, 6))
        highEndPosition_mm = CSng(System.Math.Round(_endCoordinates_mm.Y, 6))
        originPosition_mm = _span1Bay.BayOrigin_mm.Y
      End If


      Dim chordLength_mm As Double = rotatedBayLength_mm
      If lowEndPosition_mm < highEndPosition_mm Then
        If lowEndPosition_mm > originPosition_mm Then chordLength_mm -= (lowEndPosition_mm - originPosition_mm)
        If highEndPosition_mm < originPosition_mm + rotatedBayLength_mm Then chordLength_mm -= (originPosition_mm + rotatedBayLength_mm) - highEndPosition_mm

      Else
        If highEndPosition_mm > originPosition_mm Then chordLength_mm -= (highEndPosition_mm - originPosition_mm)
        If lowEndPosition_mm < originPosition_mm + rotatedBayLength_mm Then chordLength_mm -= (originPosition_mm + rotatedBayLength_mm) - lowEndPosition_mm
      End If
      Return chordLength_mm

    End Get
  End Property
  ''' <summary>
  ''' For a double span, the same trimming is applied against the second bay. A single span returns
  ''' Span1_mm for the sleeved systems and heavy-end double lengths, and 0 for single lengths and
  ''' heavy-end single lengths. When GetSpan2Bay clamped the second bay to the last bay, both spans
  ''' are trimmed against the same bay and come out equal.
  ''' </summary>
  Public ReadOnly Property Span2_mm() As Double
    Get
      Select Case _spanType
        Case SpanTypes.DoubleSpan
          Dim rotatedBayLength_mm As Single = _span2Bay.BaySize_mm
          Dim lowEndPosition_mm As Single
          Dim highEndPosition_mm As Single
          Dim originPosition_mm As Single

          If _isAlongTheBuildingBays Then
            lowEndPosition_mm = CSng(System.Math.Round(_startCoordinates_mm.X, 6))
            highEndPosition_mm = CSng(System.Math.Round(_endCoordinates_mm.X, 6))
            originPosition_mm = _span2Bay.BayOrigin_mm.X
          Else
            lowEndPosition_mm = CSng(System.Math.Round(_startCoordinates_mm.Y, 6))
            highEndPosition_mm = CSng(System.Math.Round(_endCoordinates_mm.Y, 6))
            originPosition_mm = _span2Bay.BayOrigin_mm.Y
          End If

          Dim chordLength_mm As Double = rotatedBayLength_mm
          If lowEndPosition_mm < highEndPosition_mm Then
            If lowEndPosition_mm > originPosition_mm Then chordLength_mm -= (lowEndPosition_mm - originPosition_mm)
            If highEndPosition_mm < originPosition_mm + rotatedBayLength_mm Then chordLength_mm -= (originPosition_mm + rotatedBayLength_mm) - highEndPosition_mm

          Else
            If highEndPosition_mm > originPosition_mm Then chordLength_mm -= (highEndPosition_mm - originPosition_mm)
            If lowEndPosition_mm < originPosition_mm + rotatedBayLength_mm Then chordLength_mm -= (originPosition_mm + rotatedBayLength_mm) - lowEndPosition_mm
          End If

          Return chordLength_mm

        Case SpanTypes.SingleSpan
          Select Case _systemType
            Case SystemTypes.DoubleSpanSleeved, SystemTypes.SingleSpanSleeved, SystemTypes.HeavyEndBayDoubleSpanLengths
              Return Span1_mm
            Case SystemTypes.HeavyEndBaySingleSpanLengths, SystemTypes.SingleSpanLengths
              Return 0
          End Select
      End Select
    End Get
  End Property

  ''' <summary>
  ''' Spans within 501 mm of each other, inclusive, count as equal: 6000 and 6500 do, while 6000 and
  ''' 6502 do not.
  ''' </summary>
  Public ReadOnly Property IsEqualSpan(ByVal span1_mm As Double, ByVal span2_mm As Double) As Boolean
    Get
      Return (Math.Abs(span1_mm - span2_mm) <= 501)
    End Get
  End Property
  Public ReadOnly Property IsEqualSpan() As Boolean
    Get
      Return Me.IsEqualSpan(Span1_mm, Span2_mm)
    End Get
  End Property
  ''' <summary>
  ''' Serves as the span in each span/deflection ratio below.
  ''' </summary>
  Public ReadOnly Property MaximumSpan_mm() As Double
    Get
      Return Math.Max(Span1_mm, Span2_mm)
    End Get
  End Property

  ''' <summary>
  ''' Spacing to the next purlin down the slope on the same side. It takes the largest eaves
  ''' distance below this purlin's own, searching this bay and the double-span purlins of the
  ''' previous bay, since those also run through this bay. With this purlin 3000 mm from the eaves
  ''' and others at 1200 and 4500 the result is 1800. For the lowest purlin nothing qualifies, and
  ''' the full 3000 comes back.
  ''' </summary>
  Public ReadOnly Property CentresDownSlopeOnSlope_mm() As Double
    Get
      Dim thisDistanceFrom As Double = DistanceFromEavesOnSlope_mm
      Dim thatDistanceFrom As Double
      Dim previousDistanceFrom As Double = 0
      For Each bayPurlin As BayPurlin In _parentBayPurlins
        With bayPurlin
          If .BayPosition = _bayPosition Then
            thatDistanceFrom = .DistanceFromEavesOnSlope_mm
            ' Distances of 0 or less never qualify, because the search starts from 0 and needs a
            ' strictly larger value.
            If thatDistanceFrom > previousDistanceFrom AndAlso thatDistanceFrom < thisDistanceFrom Then previousDistanceFrom = thatDistanceFrom
          End If
        End With
      Next
      ' The first bay has no previous bay to look in.
      If _span1Bay.Index > 0 Then
        For Each bayPurlin As BayPurlin In _parentBays(_span1Bay.Index - 1).BayPurlins
          With bayPurlin
            If .BayPosition = _bayPosition AndAlso .SpanType = SpanTypes.DoubleSpan Then
              thatDistanceFrom = .DistanceFromEavesOnSlope_mm
              If thatDistanceFrom > previousDistanceFrom AndAlso thatDistanceFrom < thisDistanceFrom Then previousDistanceFrom = thatDistanceFrom
            End If
          End With
        Next
      End If
      Return thisDistanceFrom - previousDistanceFrom
    End Get
  End Property
  ''' <summary>
  ''' Plan projection of the spacing, e.g. 1800 on slope at 10 degrees gives 1800 × 0.984808 =
  ''' 1772.7.
  ''' </summary>
  Public ReadOnly Property CentresDownSlopeOnPlan_mm() As Double
    Get
      Return CentresDownSlopeOnSlope_mm * _baySlope_cos
    End Get
  End Property

  ''' <summary>
  ''' Mirror of CentresDownSlopeOnSlope_mm measured from the apex. It gives the spacing to the next
  ''' purlin up the slope, or the full distance to the apex for the top purlin.
  ''' </summary>
  Public ReadOnly Property CentresUpSlopeOnSlope_mm() As Double
    Get
      Dim thisDistanceFrom As Double = DistanceFromApexOnSlope_mm
      Dim thatDistanceFrom As Double
      Dim previousDistanceFrom As Double = 0
      For Each bayPurlin As BayPurlin In _parentBayPurlins
        With bayPurlin
          If .BayPosition = _bayPosition Then
            thatDistanceFrom = .DistanceFromApexOnSlope_mm
            If thatDistanceFrom > previousDistanceFrom AndAlso thatDistanceFrom < thisDistanceFrom Then previousDistanceFrom = thatDistanceFrom
          End If
        End With
      Next
      If _span1Bay.Index > 0 Then
        For Each bayPurlin As BayPurlin In _parentBays(_span1Bay.Index - 1).BayPurlins
          With bayPurlin
            If .BayPosition = _bayPosition AndAlso .SpanType = SpanTypes.DoubleSpan Then
              thatDistanceFrom = .DistanceFromApexOnSlope_mm
              If thatDistanceFrom > previousDistanceFrom AndAlso thatDistanceFrom < thisDistanceFrom Then previousDistanceFrom = thatDistanceFrom
            End If
          End With
        Next
      End If
      Return thisDistanceFrom - previousDistanceFrom
    End Get
  End Property
  Public ReadOnly Property CentresUpSlopeOnPlan_mm() As Double
    Get
      Return CentresUpSlopeOnSlope_mm * _baySlope_cos
    End Get
  End Property

  ''' <summary>
  ''' True unless some same-side purlin in this bay, or a double-span purlin from the previous bay,
  ''' lies strictly nearer the eaves. The purlin itself and ties do not count against it.
  ''' </summary>
  Public ReadOnly Property IsPurlinClosestToEaves() As Boolean
    Get
      Dim thisDistanceFrom As Double = DistanceFromEavesOnSlope_mm
      For Each bayPurlin As BayPurlin In _parentBayPurlins
        With bayPurlin
          If .BayPosition = _bayPosition AndAlso .DistanceFromEavesOnSlope_mm < thisDistanceFrom Then Return False
        End With
      Next
      If _span1Bay.Index > 0 Then
        For Each bayPurlin As BayPurlin In _parentBays(_span1Bay.Index - 1).BayPurlins
          With bayPurlin
            If .BayPosition = _bayPosition AndAlso .SpanType = SpanTypes.DoubleSpan AndAlso .DistanceFromEavesOnSlope_mm < thisDistanceFrom Then Return False
          End With
        Next
      End If
      Return True
    End Get
  End Property
  ''' <summary>
  ''' Apex counterpart of IsPurlinClosestToEaves, with the same rules.
  ''' </summary>
  Public ReadOnly Property IsPurlinClosestToApex() As Boolean
    Get
      Dim thisDistanceFrom As Double = DistanceFromApexOnSlope_mm
      For Each bayPurlin As BayPurlin In _parentBayPurlins
        With bayPurlin
          If .BayPosition = _bayPosition AndAlso .DistanceFromApexOnSlope_mm < thisDistanceFrom Then Return False
        End With
      Next
      If _span1Bay.Index > 0 Then
        For Each bayPurlin As BayPurlin In _parentBays(_span1Bay.Index - 1).BayPurlins
          With bayPurlin
            If .BayPosition = _bayPosition AndAlso .SpanType = SpanTypes.DoubleSpan AndAlso .DistanceFromApexOnSlope_mm < thisDistanceFrom Then Return False
          End With
        Next
      End If
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Reads the frame's low-eaves flag for the side this purlin is on.
  ''' </summary>
  Public ReadOnly Property LowEaves() As Boolean
    Get
      Dim isLowEaves As Boolean = False
      If _bayPosition = BayPositions.LeftHand Then
        If _parentFrame.LeftHandLowEaves Then isLowEaves = True
      Else
        If _parentFrame.RightHandLowEaves Then isLowEaves = True
      End If
      Return isLowEaves
    End Get
  End Property
  ''' <summary>
  ''' Reads the frame's high-eaves flag for this purlin's side.
  ''' </summary>
  Public ReadOnly Property HighEaves() As Boolean
    Get
      Dim isHighEaves As Boolean = False
      If _bayPosition = BayPositions.LeftHand Then
        If _parentFrame.LeftHandHighEaves Then isHighEaves = True
      Else
        If _parentFrame.RightHandHighEaves Then isHighEaves = True
      End If
      Return isHighEaves
    End Get
  End Property

  ''' <summary>
  ''' Width of roof below the purlin that it carries. The outermost purlin takes the whole gap to
  ''' the eaves and the others take half the gap to the next purlin; a low-eaves side always takes
  ''' half. With an 1800 gap, an inner purlin carries 900, while the lowest purlin on a side without
  ''' the low-eaves flag carries 1800.
  ''' </summary>
  Public ReadOnly Property CoverDownSlopeOnSlope_mm() As Double
    Get
      Dim coverDownSlope_mm As Double = 0
      If Me.LowEaves Then
        coverDownSlope_mm = CentresDownSlopeOnSlope_mm / 2
      Else
        If Me.IsPurlinClosestToEaves Then
          coverDownSlope_mm = CentresDownSlopeOnSlope_mm
        Else
          coverDownSlope_mm = CentresDownSlopeOnSlope_mm / 2
        End If
      End If

      Return coverDownSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverDownSlopeOnPlan_mm() As Double
    Get
      Return CoverDownSlopeOnSlope_mm * _baySlope_cos
    End Get
  End Property
  ''' <summary>
  ''' Same split up the slope, using the high-eaves flag and closeness to the apex.
  ''' </summary>
  Public ReadOnly Property CoverUpSlopeOnSlope_mm() As Double
    Get
      Dim coverUpSlope_mm As Double = 0
      If Me.HighEaves Then
        coverUpSlope_mm = CentresUpSlopeOnSlope_mm / 2
      Else
        If Me.IsPurlinClosestToApex Then
          coverUpSlope_mm = CentresUpSlopeOnSlope_mm
        Else
          coverUpSlope_mm = CentresUpSlopeOnSlope_mm / 2
        End If

      End If

      Return coverUpSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverUpSlopeOnPlan_mm() As Double
    Get
      Return CoverUpSlopeOnSlope_mm * _baySlope_cos
    End Get
  End Property
  ''' <summary>
  ''' Total load width, e.g. 900 down plus 1000 up gives 1900. SelectSection and UpdateSection pass
  ''' this on as the purlin centres.
  ''' </summary>
  Public ReadOnly Property CoverWidthOnSlope_mm() As Double
    Get
      Return CoverDownSlopeOnSlope_mm + CoverUpSlopeOnSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthOnPlan_mm() As Double
    Get
      Return CoverDownSlopeOnPlan_mm + CoverUpSlopeOnPlan_mm
    End Get
  End Property

  ''' <summary>
  ''' Edges of the cover strip, measured from the eaves. Eaves distances grow up the slope, so the
  ''' down-slope cover is subtracted and the up-slope cover added: 3000 from the eaves with covers
  ''' of 900 and 1000 gives 2100 and 4000.
  ''' </summary>
  Public ReadOnly Property CoverWidthDownSlopeFromEavesOnSlope_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.EavesToApexOnSlope) - CoverDownSlopeOnSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthUpSlopeFromEavesOnSlope_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.EavesToApexOnSlope) + CoverUpSlopeOnSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthDownSlopeFromEavesOnPlan_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.EavesToApexOnPlan) - CoverDownSlopeOnPlan_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthUpSlopeFromEavesOnPlan_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.EavesToApexOnPlan) + CoverUpSlopeOnPlan_mm
    End Get
  End Property

  ''' <summary>
  ''' Measured from the apex the signs swap, because apex distances grow down the slope: 2500 with
  ''' covers of 900 and 1000 gives 3400 and 1500.
  ''' </summary>
  Public ReadOnly Property CoverWidthDownSlopeFromApexOnSlope_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.ApexToEavesOnSlope) + CoverDownSlopeOnSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthUpSlopeFromApexOnSlope_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.ApexToEavesOnSlope) - CoverUpSlopeOnSlope_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthDownSlopeFromApexOnPlan_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.ApexToEavesOnPlan) + CoverDownSlopeOnPlan_mm
    End Get
  End Property
  Public ReadOnly Property CoverWidthUpSlopeFromApexOnPlan_mm() As Double
    Get
      Return Distance_mm(DistanceFromTypes.ApexToEavesOnPlan) - CoverUpSlopeOnPlan_mm
    End Get
  End Property

  Public ReadOnly Property BaySlope_degrees() As Double
    Get
      Return _baySlope_degrees
    End Get
  End Property
  ''' <summary>
  ''' Flat, mansard, curved, parapet and mono-pitched roofs use the single roof pitch. Duo-pitched
  ''' roofs use Face3's pitch for the left side and Face1's for the right. Hipped roofs use their
  ''' own pitch. Any other roof type falls out of the Select and returns 0.
  ''' </summary>
  Private Function GetBaySlope_degrees() As Double
    Select Case _parentFrame.RoofType
      Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves, BuildingDimensions.RoofTypes.FlatWithMansardEaves, BuildingDimensions.RoofTypes.MonoPitched, BuildingDimensions.RoofTypes.FlatWithParapets, BuildingDimensions.RoofTypes.FlatWithSharpEaves
        Return _parentBuildingDimensions.RoofPitch_degrees
      Case BuildingDimensions.RoofTypes.DuoPitched
        If _bayPosition = BayPositions.LeftHand Then
          Return _parentBuildingDimensions.Face3RoofPitch_degrees
        Else
          Return _parentBuildingDimensions.Face1RoofPitch_degrees
        End If
      Case BuildingDimensions.RoofTypes.Hipped
        Return _parentBuildingDimensions.HippedRoofPitch_degrees
    End Select
  End Function
  ''' <summary>
  ''' Computed from the stored degrees on each call, which gives the same value as the cached
  ''' radians.
  ''' </summary>
  Public ReadOnly Property BaySlope_radians() As Double
    Get
      Return _baySlope_degrees * (Math.PI / 180)
    End Get
  End Property

  ''' <summary>
  ''' Returns 0 when no section has been selected yet.
  ''' </summary>
  Public ReadOnly Property SectionWeight_kgm() As Single
    Get
      If _selectedSection Is Nothing Then
        Return 0
      Else
        Return _selectedSection.SelfWeight_W_kgm
      End If
    End Get
  End Property
  ''' <summary>
  ''' Formats with three decimals and the unit text, e.g. 5.1 becomes 5.100 kg/m in a culture with a
  ''' dot decimal separator.
  ''' </summary>
  Public ReadOnly Property FormattedSectionWeight_kgm() As String
    Get
      Return Format(SectionWeight_kgm, "0.000 kg/m")
    End Get
  End Property

  ''' <summary>
  ''' Each flag tells whether the stored distance uses that reference line. Each _mm partner
  ''' converts the stored position to that line through Distance_mm, whatever the stored type is.
  ''' </summary>
  Public ReadOnly Property DimensionFromEavesOnSlope() As Boolean
    Get
      Return _distanceFromType = BayPurlin.DistanceFromTypes.EavesToApexOnSlope
    End Get
  End Property
  Public ReadOnly Property DistanceFromEavesOnSlope_mm() As Double
    Get
      Return Distance_mm(BayPurlin.DistanceFromTypes.EavesToApexOnSlope)
    End Get
  End Property
  Public ReadOnly Property DimensionFromEavesOnPlan() As Boolean
    Get
      Return _distanceFromType = BayPurlin.DistanceFromTypes.EavesToApexOnPlan
    End Get
  End Property
  Public ReadOnly Property DistanceFromEavesOnPlan_mm() As Double
    Get
      Return Distance_mm(BayPurlin.DistanceFromTypes.EavesToApexOnPlan)
    End Get
  End Property
  Public ReadOnly Property DistanceFromApexOnSlope() As Boolean
    Get
      Return _distanceFromType = BayPurlin.DistanceFromTypes.ApexToEavesOnSlope
    End Get
  End Property
  Public ReadOnly Property DistanceFromApexOnSlope_mm() As Double
    Get
      Return Distance_mm(BayPurlin.DistanceFromTypes.ApexToEavesOnSlope)
    End Get
  End Property
  Public ReadOnly Property DistanceFromApexOnPlan() As Boolean
    Get
      Return _distanceFromType = BayPurlin.DistanceFromTypes.ApexToEavesOnPlan
    End Get
  End Property
  Public ReadOnly Property DistanceFromApexOnPlan_mm() As Double
    Get
      Return Distance_mm(BayPurlin.DistanceFromTypes.ApexToEavesOnPlan)
    End Get
  End Property
  Public ReadOnly Property DistanceFromSupportStartOnSlope() As Boolean
    Get
      Return _distanceFromType = BayPurlin.DistanceFromTypes.SupportStartOnSlope
    End Get
  End Property
  Public ReadOnly Property DistanceFromSupportStartOnSlope_mm() As Double
    Get
      Return Distance_mm(BayPurlin.DistanceFromTypes.SupportStartOnSlope)
    End Get
  End Property
  Public ReadOnly Property DistanceFromSupportStartOnPlan() As Boolean
    Get
      Return _distanceFromType = BayPurlin.DistanceFromTypes.SupportStartOnPlan
    End Get
  End Property
  Public ReadOnly Property DistanceFromSupportStartOnPlan_mm() As Double
    Get
      Return Distance_mm(BayPurlin.DistanceFromTypes.SupportStartOnPlan)
    End Get
  End Property

  ''' <summary>
  ''' Factored downward load over downward capacity, raised to either snow drift ratio when that is
  ''' larger: 4.2 / 5.0 = 0.84 becomes 0.9 when a drift ratio is 0.9. A zero capacity gives infinity
  ''' or NaN from the Double division.
  ''' </summary>
  Public ReadOnly Property AppliedCapacity_Downward_Ratio() As Double
    Get
      Dim result As Double = _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 / _ultimateCapacity_Downward_kNm2
      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > result Then result = _spanX_AppliedCapacity_SnowDriftAlong_Ratio
      If _spanY_AppliedCapacity_SnowDriftAlong_Ratio > result Then result = _spanY_AppliedCapacity_SnowDriftAlong_Ratio
      Return result
    End Get
  End Property
  Public ReadOnly Property FormattedAppliedCapacity_Downward_Ratio() As String
    Get
      Return Format(AppliedCapacity_Downward_Ratio, "0.000 (Ratio)")
    End Get
  End Property
  ''' <summary>
  ''' The upward ratio has no snow drift term, and follows the same Double division rules on a zero
  ''' capacity.
  ''' </summary>
  Public ReadOnly Property AppliedCapacity_Upward_Ratio() As Double
    Get
      Return _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 / _ultimateCapacity_Upward_kNm2
    End Get
  End Property
  Public ReadOnly Property FormattedAppliedCapacity_Upward_Ratio() As String
    Get
      Return Format(AppliedCapacity_Upward_Ratio, "0.000 (Ratio)")
    End Get
  End Property

  Public ReadOnly Property FormattedDeflection_Downward_mm() As String
    Get
      Return Format(_deflection_Downward_mm, "0.000 mm")
    End Get
  End Property
  ''' <summary>
  ''' The longest span divided by the deflection, shown as span/n: 6000 over 20 gives 300.0. A zero
  ''' deflection returns 0 instead of dividing.
  ''' </summary>
  Public ReadOnly Property Deflection_Downward_Ratio() As Double
    Get
      If _deflection_Downward_mm = 0 Then Return 0
      Return MaximumSpan_mm / _deflection_Downward_mm
    End Get
  End Property
  Public ReadOnly Property FormattedDeflection_Downward_Ratio() As String
    Get
      Return Format(Deflection_Downward_Ratio, "0.0 (span/n)")
    End Get
  End Property

  Public ReadOnly Property FormattedDeflection_UpwardWindPressure_mm() As String
    Get
      Return Format(_deflection_UpwardWindPressure_mm, "0.000 mm")
    End Get
  End Property
  Public ReadOnly Property Deflection_UpwardWindPressure_Ratio() As Double
    Get
      If _deflection_UpwardWindPressure_mm = 0 Then Return 0
      Return MaximumSpan_mm / _deflection_UpwardWindPressure_mm
    End Get
  End Property
  Public ReadOnly Property FormattedDeflection_UpwardWindPressure_Ratio() As String
    Get
      Return Format(Deflection_UpwardWindPressure_Ratio, "0.0 (span/n)")
    End Get
  End Property
  Public ReadOnly Property FormattedDeflection_UpwardWindSuction_mm() As String
    Get
      Return Format(_deflection_UpwardWindSuction_mm, "0.000 mm")
    End Get
  End Property
  Public ReadOnly Property Deflection_UpwardWindSuction_Ratio() As Double
    Get
      If _deflection_UpwardWindSuction_mm = 0 Then Return 0
      Return MaximumSpan_mm / _deflection_UpwardWindSuction_mm
    End Get
  End Property
  Public ReadOnly Property FormattedDeflection_UpwardWindSuction_Ratio() As String
    Get
      Return Format(Deflection_UpwardWindSuction_Ratio, "0.0 (span/n)")
    End Get
  End Property
  ''' <summary>
  ''' The governing upward deflection is the larger of the wind pressure result and the wind suction
  ''' result.
  ''' </summary>
  Public ReadOnly Property Deflection_Upward_mm() As Double
    Get
      Return Math.Max(_deflection_UpwardWindPressure_mm, _deflection_UpwardWindSuction_mm)
    End Get
  End Property
  Public ReadOnly Property FormattedDeflection_Upward_mm() As String
    Get
      Return Format(Deflection_Upward_mm, "0.000 mm")
    End Get
  End Property
  Public ReadOnly Property Deflection_Upward_Ratio() As Double
    Get
      Dim upwardDeflection_mm As Double = Deflection_Upward_mm
      If upwardDeflection_mm = 0 Then Return 0
      Return MaximumSpan_mm / upwardDeflection_mm
    End Get
  End Property
  Public ReadOnly Property FormattedDeflection_Upward_Ratio() As String
    Get
      Return Format(Deflection_Upward_Ratio, "0.0 (span/n)")
    End Get
  End Property

  ''' <summary>
  ''' Supports are looked up at the purlin's start position on the cross axis: Y for purlins along
  ''' the bays, X for purlins across.
  ''' </summary>
  Public ReadOnly Property StartSupportingMemberAlong() As BaySupport
    Get
      Return StartSupportingMemberAtPointAlong(_startCoordinates_mm.Y)
    End Get
  End Property
  Public ReadOnly Property EndSupportingMemberAlong() As BaySupport
    Get
      Return EndSupportingMemberAtPointAlong(_startCoordinates_mm.Y)
    End Get
  End Property
  Public ReadOnly Property StartSupportingMemberAcross() As BaySupport
    Get
      Return StartSupportingMemberAtPointAcross(_startCoordinates_mm.X)
    End Get
  End Property
  Public ReadOnly Property EndSupportingMemberAcross() As BaySupport
    Get
      Return EndSupportingMemberAtPointAcross(_startCoordinates_mm.X)
    End Get
  End Property

  ''' <summary>
  ''' Negated slope of the start support, or 0 when no support is found at the start.
  ''' </summary>
  Public ReadOnly Property AlongElevationRotation_degrees() As Single
    Get
      If StartSupportingMemberAlong Is Nothing Then Return 0
      Return -CSng(StartSupportingMemberAlong.SlopeAcross_degrees)
    End Get
  End Property
  Public ReadOnly Property AcrossElevationRotation_degrees() As Single
    Get
      If StartSupportingMemberAcross Is Nothing Then Return 0
      Return -CSng(StartSupportingMemberAcross.SlopeAlong_degrees)
    End Get
  End Property

  ''' <summary>
  ''' True only when Line2DF.AngleR returns exactly -90 or 0 for the plan line from start to end;
  ''' every other direction gives False.
  ''' </summary>
  Public ReadOnly Property BackOfWebOnLeft() As Boolean
    Get
      Dim baseLineOfPurlin_degrees As Double = Line2DF.AngleR(_startCoordinates_mm.ToPoint2DR, _endCoordinates_mm.ToPoint2DR)
      If baseLineOfPurlin_degrees = -90 Or baseLineOfPurlin_degrees = 0 Then Return True
      Return False
    End Get
  End Property

  Public ReadOnly Property BaySlope_cos() As Double
    Get
      Return _baySlope_cos
    End Get
  End Property
  Public ReadOnly Property BaySlope_sin() As Double
    Get
      Return _baySlope_sin
    End Get
  End Property
  Public ReadOnly Property BaySlope_tan() As Double
    Get
      Return _baySlope_tan
    End Get
  End Property
  ''' <summary>
  ''' Whether this bay's purlin is sleeved to the purlin in the bay before. Here the end index is
  ''' start plus spans. For double-span sleeved runs that begin with a single span, bay start+1
  ''' qualifies, and so does the end index when the count is even; runs that begin with a double
  ''' span qualify only at the end index with an odd count. With start 0, four spans and a
  ''' single-span start, bays 1 and 4 return True. The other sleeved and heavy-end types are sleeved
  ''' in every bay but the first, and single lengths never are.
  ''' </summary>
  Public ReadOnly Property SleevedToPreviousBayPurlin() As Boolean
    Get
      Dim myBayIndex As Integer = _bayIndex
      Dim endBayIndex As Integer = _startBayIndex + _numberOfBaySpans
      Dim evenNumberOfSpans As Boolean = (_numberOfBaySpans Mod 2 = 0)
      Select Case _systemType
        Case SystemTypes.DoubleSpanSleeved
          If _startBaySpanType = SpanTypes.SingleSpan Then
            If myBayIndex = _startBayIndex + 1 OrElse (myBayIndex = endBayIndex AndAlso evenNumberOfSpans) Then Return True
          Else
            If myBayIndex = endBayIndex AndAlso Not evenNumberOfSpans Then Return True
          End If
          Return False
        Case SystemTypes.SingleSpanSleeved
          If myBayIndex = _startBayIndex Then Return False Else Return True
        Case SystemTypes.HeavyEndBayDoubleSpanLengths
          If myBayIndex = _startBayIndex Then Return False Else Return True
        Case SystemTypes.HeavyEndBaySingleSpanLengths
          If myBayIndex = _startBayIndex Then Return False Else Return True
        Case SystemTypes.SingleSpanLengths
          Return False
      End Select
    End Get
  End Property
  ''' <summary>
  ''' Every system type except single lengths counts as sleeved.
  ''' </summary>
  Public ReadOnly Property Sleeved() As Boolean
    Get
      If _systemType = SystemTypes.SingleSpanLengths Then Return False Else Return True
    End Get
  End Property

  ''' <summary>
  ''' Plan rectangle of roof carried by the purlin: the purlin line widened by the down-slope and
  ''' up-slope covers, either on plan or on slope. A purlin running along X (angle a multiple of
  ''' 180) is widened in Y and any other purlin in X; the right side mirrors the left. A left-side
  ''' purlin from (0, 3000) to (6000, 3000) with covers of 900 and 1000 gives (0, 2100), (0, 4000),
  ''' (6000, 4000), (6000, 2100).
  ''' </summary>
  Public ReadOnly Property CoverZoneToPolygon2DF(ByVal returnPolygonOnPlan As Boolean) As Polygon2DF
    Get
      Dim coverDownSlope_mm, coverUpSlope_mm As Single
      If returnPolygonOnPlan Then
        coverDownSlope_mm = CSng(CoverDownSlopeOnPlan_mm)
        coverUpSlope_mm = CSng(CoverUpSlopeOnPlan_mm)
      Else
        coverDownSlope_mm = CSng(CoverDownSlopeOnSlope_mm)
        coverUpSlope_mm = CSng(CoverUpSlopeOnSlope_mm)
      End If

      Dim purlinStart As PointF = _startCoordinates_mm.ToPointF
      Dim purlinEnd As PointF = _endCoordinates_mm.ToPointF
      Dim angle_degrees As Single = Line2DF.AngleF(purlinStart, purlinEnd)
      Dim points(3) As PointF
      ' Single Mod 180 is 0 for angles such as 0, 180 and -180.
      If angle_degrees Mod 180 = 0 Then
        If _bayPosition = BayPositions.LeftHand Then
          points(0) = New PointF(purlinStart.X, purlinStart.Y - coverDownSlope_mm)
          points(1) = New PointF(purlinStart.X, purlinStart.Y + coverUpSlope_mm)
          points(2) = New PointF(purlinEnd.X, purlinEnd.Y + coverUpSlope_mm)
          points(3) = New PointF(purlinEnd.X, purlinEnd.Y - coverDownSlope_mm)
        Else
          points(0) = New PointF(purlinStart.X, purlinStart.Y + coverDownSlope_mm)
          points(1) = New PointF(purlinStart.X, purlinStart.Y - coverUpSlope_mm)
          points(2) = New PointF(purlinEnd.X, purlinEnd.Y - coverUpSlope_mm)
          points(3) = New PointF(purlinEnd.X, purlinEnd.Y + coverDownSlope_mm)
        End If
      Else
        If _bayPosition = BayPositions.LeftHand Then
          points(0) = New PointF(purlinStart.X - coverDownSlope_mm, purlinStart.Y)
          points(1) = New PointF(purlinStart.X + coverUpSlope_mm, purlinStart.Y)
          points(2) = New PointF(purlinEnd.X + coverUpSlope_mm, purlinEnd.Y)
          points(3) = New PointF(purlinEnd.X - coverDownSlope_mm, purlinEnd.Y)
        Else
          points(0) = New PointF(purlinStart.X + coverDownSlope_mm, purlinStart.Y)
          points(1) = New PointF(purlinStart.X - coverUpSlope_mm, purlinStart.Y)
          points(2) = New PointF(purlinEnd.X - coverUpSlope_mm, purlinEnd.Y)
          points(3) = New PointF(purlinEnd.X + coverDownSlope_mm, purlinEnd.Y)
        End If
      End If
      Return New Polygon2DF(points)
    End Get
  End Property
  Public ReadOnly Property CoverZoneOnPlanToPolygon2DF() As Polygon2DF
    Get
      Return Me.CoverZoneToPolygon2DF(True)
    End Get
  End Property
  Public ReadOnly Property CoverZoneOnSlopeToPolygon2DF() As Polygon2DF
    Get
      Return Me.CoverZoneToPolygon2DF(False)
    End Get
  End Property

  ''' <summary>
  ''' The part of the cover zone over the first span. For a purlin along X, the left side stops at
  ''' start X plus span 1 and the right side begins at start X minus span 2. Any other direction
  ''' returns the full zone. Single spans count span 2 as 0.
  ''' </summary>
  Public ReadOnly Property Span1CoverZoneToPolygon2DF(ByVal returnPolygonOnPlan As Boolean) As Polygon2DF
    Get
      Dim coverDownSlope_mm, coverUpSlope_mm As Single
      If returnPolygonOnPlan Then
        coverDownSlope_mm = CSng(CoverDownSlopeOnPlan_mm)
        coverUpSlope_mm = CSng(CoverUpSlopeOnPlan_mm)
      Else
        coverDownSlope_mm = CSng(CoverDownSlopeOnSlope_mm)
        coverUpSlope_mm = CSng(CoverUpSlopeOnSlope_mm)
      End If

      Dim purlinStart As PointF = _startCoordinates_mm.ToPointF
      Dim purlinEnd As PointF = _endCoordinates_mm.ToPointF
      Dim span1 As Single = CSng(Span1_mm)
      Dim span2 As Single
      If SpanType = SpanTypes.SingleSpan Then span2 = 0 Else span2 = CSng(Span2_mm)
      Dim angle_degrees As Single = Line2DF.AngleF(purlinStart, purlinEnd)
      Dim points(3) As PointF
      If angle_degrees Mod 180 = 0 Then
        If _bayPosition = BayPositions.LeftHand Then
          points(0) = New PointF(purlinStart.X, purlinStart.Y - coverDownSlope_mm)
          points(1) = New PointF(purlinStart.X, purlinStart.Y + coverUpSlope_mm)
          points(2) = New PointF(purlinStart.X + span1, purlinEnd.Y + coverUpSlope_mm)
          points(3) = New PointF(purlinStart.X + span1, purlinEnd.Y - coverDownSlope_mm)
        Else
          points(0) = New PointF(purlinStart.X - span2, purlinStart.Y + coverDownSlope_mm)
          points(1) = New PointF(purlinStart.X - span2, purlinStart.Y - coverUpSlope_mm)
          points(2) = New PointF(purlinEnd.X, purlinEnd.Y - coverUpSlope_mm)
          points(3) = New PointF(purlinEnd.X, purlinEnd.Y + coverDownSlope_mm)
        End If
      Else
        If _bayPosition = BayPositions.LeftHand Then
          points(0) = New PointF(purlinStart.X - coverDownSlope_mm, purlinStart.Y)
          points(1) = New PointF(purlinStart.X + coverUpSlope_mm, purlinStart.Y)
          points(2) = New PointF(purlinEnd.X + coverUpSlope_mm, purlinEnd.Y)
          points(3) = New PointF(purlinEnd.X - coverDownSlope_mm, purlinEnd.Y)
        Else
          points(0) = New PointF(purlinStart.X + coverDownSlope_mm, purlinStart.Y)
          points(1) = New PointF(purlinStart.X - coverUpSlope_mm, purlinStart.Y)
          points(2) = New PointF(purlinEnd.X - coverUpSlope_mm, purlinEnd.Y)
          points(3) = New PointF(purlinEnd.X + coverDownSlope_mm, purlinEnd.Y)
        End If
      End If
      Return New Polygon2DF(points)
    End Get
  End Property
  Public ReadOnly Property Span1CoverZoneOnPlanToPolygon2DF() As Polygon2DF
    Get
      Return Me.Span1CoverZoneToPolygon2DF(True)
    End Get
  End Property
  Public ReadOnly Property Span1CoverZoneOnSlopeToPolygon2DF() As Polygon2DF
    Get
      Return Me.Span1CoverZoneToPolygon2DF(False)
    End Get
  End Property

  ''' <summary>
  ''' The part of the cover zone over the second span, for purlins along X only. The left side runs
  ''' from start X plus span 1 to the end, and the right side from start X minus span 2 up to start
  ''' X. Any other direction returns Nothing, so callers must check for it.
  ''' </summary>
  Public ReadOnly Property Span2CoverZoneToPolygon2DF(ByVal returnPolygonOnPlan As Boolean) As Polygon2DF
    Get
      Dim coverDownSlope_mm, coverUpSlope_mm As Single
      If returnPolygonOnPlan Then
        coverDownSlope_mm = CSng(CoverDownSlopeOnPlan_mm)
        coverUpSlope_mm = CSng(CoverUpSlopeOnPlan_mm)
      Else
        coverDownSlope_mm = CSng(CoverDownSlopeOnSlope_mm)
        coverUpSlope_mm = CSng(CoverUpSlopeOnSlope_mm)
      End If

      Dim purlinStart As PointF = _startCoordinates_mm.ToPointF
      Dim purlinEnd As PointF = _endCoordinates_mm.ToPointF
      Dim span1 As Single = CSng(Span1_mm)
      Dim span2 As Single
      If SpanType = SpanTypes.SingleSpan Then span2 = 0 Else span2 = CSng(Span2_mm)
      Dim angle_degrees As Single = Line2DF.AngleF(purlinStart, purlinEnd)
      Dim points(3) As PointF
      If angle_degrees Mod 180 = 0 Then
        If _bayPosition = BayPositions.LeftHand Then
          points(0) = New PointF(purlinStart.X + span1, purlinStart.Y - coverDownSlope_mm)
          points(1) = New PointF(purlinStart.X + span1, purlinStart.Y + coverUpSlope_mm)
          points(2) = New PointF(purlinEnd.X, purlinEnd.Y + coverUpSlope_mm)
          points(3) = New PointF(purlinEnd.X, purlinEnd.Y - coverDownSlope_mm)
        Else
          points(0) = New PointF(purlinStart.X - span2, purlinStart.Y + coverDownSlope_mm)
          points(1) = New PointF(purlinStart.X - span2, purlinStart.Y - coverUpSlope_mm)
          points(2) = New PointF(purlinStart.X, purlinEnd.Y - coverUpSlope_mm)
          points(3) = New PointF(purlinStart.X, purlinEnd.Y + coverDownSlope_mm)
        End If
        Return New Polygon2DF(points)
      End If
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property Span2CoverZoneOnPlanToPolygon2DF() As Polygon2DF
    Get
      Return Me.Span2CoverZoneToPolygon2DF(True)
    End Get
  End Property
  Public ReadOnly Property Span2CoverZoneOnSlopeToPolygon2DF() As Polygon2DF
    Get
      Return Me.Span2CoverZoneToPolygon2DF(False)
    End Get
  End Property

  Public Sub New()
  End Sub
  ''' <summary>
  ''' Going through the Parent property fills the owner caches at construction.
  ''' </summary>
  Public Sub New(ByVal parent As Object)
    Me.New()
    Me.Parent = parent
  End Sub

  ''' <summary>
  ''' Moves the whole run to a new side, reference line and distance. Each run member gets its
  ''' initial span type back and is placed; a double span that cannot be placed is tried again as a
  ''' single span, and keeps DoubleSpan if that also fails. The first member that cannot be placed
  ''' stops the pass. Every member that then differs from this purlin's old setting is placed back
  ''' there, with the same fallback. Returns True only when every member was placed.
  ''' </summary>
  Public Function UpdatePurlinRun_PositionFromDistance(ByVal bayPosition As BayPositions, ByVal distanceFromType As DistanceFromTypes, ByVal distance_mm As Double) As Boolean
    Dim oldBayPosition As BayPositions = _bayPosition
    Dim oldDistanceFromType As DistanceFromTypes = _distanceFromType
    Dim oldDistance_mm As Double = _distanceFrom_mm

    ' Only this purlin's own type changes here. PositionFromX/Y read it to turn the placed
    ' coordinates back into _distanceFrom_mm.
    _distanceFromType = distanceFromType
    Dim anyErrors As Boolean = False
    For Each bay As Bay In _parentBays
      For Each bayPurlin As BayPurlin In bay.BayPurlins
        With bayPurlin
          If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
            ' Going back to the initial type first stops an earlier fallback to a single span from
            ' sticking.
            If .SpanType <> .InitialSpanType Then .SpanType = .InitialSpanType
            .DistanceFromValid = .PositionFromDistance(bayPosition, distanceFromType, distance_mm)

            ' The span type decides how far ahead EndSupportingMemberAtPointAlong/Across look for
            ' the end support, two bays or one, so a single span may find a support that the
            ' double span could not.
            If Not .DistanceFromValid AndAlso .SpanType = SpanTypes.DoubleSpan Then
              .SpanType = SpanTypes.SingleSpan
              .DistanceFromValid = .PositionFromDistance(bayPosition, distanceFromType, distance_mm)
              If Not .DistanceFromValid Then .SpanType = SpanTypes.DoubleSpan
            End If

            If .DistanceFromValid Then
              ' Only the first run member in each bay is handled; the search then moves on to the
              ' next bay.
              Exit For
            Else
              anyErrors = True
              Exit For
            End If
          End If
        End With
      Next
      ' One failure ends the forward pass, and the bays after it are not touched.
      If anyErrors Then Exit For
    Next

    If anyErrors Then
      For Each bay As Bay In _parentBays
        For Each bayPurlin As BayPurlin In bay.BayPurlins
          With bayPurlin
            If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
              ' Members that already match the old side, type and distance are skipped. This
              ' covers the members the forward pass never reached, when they shared this purlin's
              ' settings.
              If .BayPosition <> oldBayPosition OrElse .DistanceFromType <> oldDistanceFromType OrElse .DistanceFrom_mm <> oldDistance_mm Then
                If .SpanType <> .InitialSpanType Then .SpanType = .InitialSpanType
                .DistanceFromValid = .PositionFromDistance(oldBayPosition, oldDistanceFromType, oldDistance_mm)
                If Not .DistanceFromValid AndAlso .SpanType = SpanTypes.DoubleSpan Then
                  .SpanType = SpanTypes.SingleSpan
                  .DistanceFromValid = .PositionFromDistance(oldBayPosition, oldDistanceFromType, oldDistance_mm)
                  If Not .DistanceFromValid Then .SpanType = SpanTypes.DoubleSpan
                End If
              End If
              Exit For
            End If
          End With
        Next
      Next
    End If

    Return Not anyErrors
  End Function
  ''' <summary>
  ''' Same forward pass and rollback as UpdatePurlinRun_PositionFromDistance, but each member is
  ''' placed at a plan X. The rollback still goes through PositionFromDistance with the old
  ''' settings. Success shows only through each member's DistanceFromValid, since nothing is
  ''' returned.
  ''' </summary>
  Public Sub UpdatePurlinRun_PositionFromX(ByVal x_mm As Double)
    Dim oldBayPosition As BayPositions = _bayPosition
    Dim oldDistanceFromType As DistanceFromTypes = _distanceFromType
    Dim oldDistance_mm As Double = _distanceFrom_mm

    Dim anyErrors As Boolean = False
    For Each bay As Bay In _parentBays
      For Each bayPurlin As BayPurlin In bay.BayPurlins
        With bayPurlin
          If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
            If .SpanType <> .InitialSpanType Then .SpanType = .InitialSpanType
            .DistanceFromValid = .PositionFromX(x_mm)

            If Not .DistanceFromValid AndAlso .SpanType = SpanTypes.DoubleSpan Then
              .SpanType = SpanTypes.SingleSpan
              .DistanceFromValid = .PositionFromX(x_mm)
              If Not .DistanceFromValid Then .SpanType = SpanTypes.DoubleSpan
            End If

            If .DistanceFromValid Then
              Exit For
            Else
              anyErrors = True
              Exit For
            End If
          End If
        End With
      Next
      If anyErrors Then Exit For
    Next

    If anyErrors Then
      For Each bay As Bay In _parentBays
        For Each bayPurlin As BayPurlin In bay.BayPurlins
          With bayPurlin
            If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
              If .BayPosition <> oldBayPosition OrElse .DistanceFromType <> oldDistanceFromType OrElse .DistanceFrom_mm <> oldDistance_mm Then
                If .SpanType <> .InitialSpanType Then .SpanType = .InitialSpanType
                .DistanceFromValid = .PositionFromDistance(oldBayPosition, oldDistanceFromType, oldDistance_mm)
                If Not .DistanceFromValid AndAlso .SpanType = SpanTypes.DoubleSpan Then
                  .SpanType = SpanTypes.SingleSpan
                  .DistanceFromValid = .PositionFromDistance(oldBayPosition, oldDistanceFromType, oldDistance_mm)
                  If Not .DistanceFromValid Then .SpanType = SpanTypes.DoubleSpan
                End If
              End If
              Exit For
            End If
          End With
        Next
      Next
    End If
  End Sub
  ''' <summary>
  ''' Y counterpart of UpdatePurlinRun_PositionFromX, with the same rollback through the old
  ''' distance settings.
  ''' </summary>
  Public Sub UpdatePurlinRun_PositionFromY(ByVal y_mm As Double)
    Dim oldBayPosition As BayPositions = _bayPosition
    Dim oldDistanceFromType As DistanceFromTypes = _distanceFromType
    Dim oldDistance_mm As Double = _distanceFrom_mm

    Dim anyErrors As Boolean = False
    For Each bay As Bay In _parentBays
      For Each bayPurlin As BayPurlin In bay.BayPurlins
        With bayPurlin
          If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
            If .SpanType <> .InitialSpanType Then .SpanType = .InitialSpanType
            .DistanceFromValid = .PositionFromY(y_mm)

            If Not .DistanceFromValid AndAlso .SpanType = SpanTypes.DoubleSpan Then
              .SpanType = SpanTypes.SingleSpan
              .DistanceFromValid = .PositionFromY(y_mm)
              If Not .DistanceFromValid Then .SpanType = SpanTypes.DoubleSpan
            End If

            If .DistanceFromValid Then
              Exit For
            Else
              anyErrors = True
              Exit For
            End If
          End If
        End With
      Next
      If anyErrors Then Exit For
    Next

    If anyErrors Then
      For Each bay As Bay In _parentBays
        For Each bayPurlin As BayPurlin In bay.BayPurlins
          With bayPurlin
            If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
              If .BayPosition <> oldBayPosition OrElse .DistanceFromType <> oldDistanceFromType OrElse .DistanceFrom_mm <> oldDistance_mm Then
                If .SpanType <> .InitialSpanType Then .SpanType = .InitialSpanType
                .DistanceFromValid = .PositionFromDistance(oldBayPosition, oldDistanceFromType, oldDistance_mm)
                If Not .DistanceFromValid AndAlso .SpanType = SpanTypes.DoubleSpan Then
                  .SpanType = SpanTypes.SingleSpan
                  .DistanceFromValid = .PositionFromDistance(oldBayPosition, oldDistanceFromType, oldDistance_mm)
                  If Not .DistanceFromValid Then .SpanType = SpanTypes.DoubleSpan
                End If
              End If
              Exit For

            End If
          End With
        Next
      Next
    End If
  End Sub
  ''' <summary>
  ''' Writes through SetSystemType rather than the property setter, which would call this method
  ''' again. One member per bay is updated.
  ''' </summary>
  Public Sub UpdatePurlinRun_SystemType(ByVal systemType As SystemTypes)
    For Each bay As Bay In _parentBays
      For Each bayPurlin As BayPurlin In bay.BayPurlins
        With bayPurlin
          If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
            .SetSystemType(systemType)
            Exit For
          End If
        End With
      Next
    Next
  End Sub
  ''' <summary>
  ''' Same fan-out for the span count, through SetNumberOfBaySpans.
  ''' </summary>
  Public Sub UpdatePurlinRun_NumberOfBaySpans(ByVal numberOfBaySpans As Integer)
    For Each bay As Bay In _parentBays
      For Each bayPurlin As BayPurlin In bay.BayPurlins
        With bayPurlin
          If .StartBayIndex = _startBayIndex AndAlso .StartPurlinID = _startPurlinID Then
            .SetNumberOfBaySpans(numberOfBaySpans)
            Exit For
          End If
        End With
      Next
    Next
  End Sub

  ''' <summary>
  ''' Places this purlin at plan Y between the supports found there, then stores its side and
  ''' distance. When either support is missing it returns False and leaves the coordinates
  ''' unchanged; otherwise it always returns True. The offset passed to PositionFromYOnPlan is the
  ''' roof sheeting dimension plus half the rafter depth.
  ''' </summary>
  Public Function PositionFromY(ByVal y_mm As Double) As Boolean
    Dim startSupportingMember As BaySupport = StartSupportingMemberAtPointAlong(y_mm)
    Dim endSupportingMember As BaySupport = EndSupportingMemberAtPointAlong(y_mm)
    If startSupportingMember Is Nothing OrElse endSupportingMember Is Nothing Then Return False
    Dim distanceFrom As Double
    Dim rafterSheetingDimension_mm As Double = _parentBuildingDimensions.RoofSheetingDimension_mm + (_parentBuildingDimensions.RoofRafterSectionDepth / 2)

    Dim startSupportLine As Line3DR
    Dim endSupportLine As Line3DR
    Dim purlinStartPosition_mm As Point3DR
    Dim purlinEndPosition_mm As Point3DR

    startSupportLine = New Line3DR(startSupportingMember.StartCoordinates_mm, startSupportingMember.EndCoordinates_mm)
    endSupportLine = New Line3DR(endSupportingMember.StartCoordinates_mm, endSupportingMember.EndCoordinates_mm)
    ' The point worked out from the start support comes back in purlinEndPosition_mm, and the
    ' end-support point comes back in purlinStartPosition_mm.
    PositionFromYOnPlan(y_mm, startSupportLine, endSupportLine, rafterSheetingDimension_mm, purlinEndPosition_mm, purlinStartPosition_mm)

    ' Following those names, the start-support point becomes the start exactly when
    ' _backOfWebFacingApex equals (start support's start Y > its end Y); otherwise the end-support
    ' point becomes the start.
    If _backOfWebFacingApex Then
      If startSupportLine.StartPoint.Y > startSupportLine.EndPoint.Y Then
        _startCoordinates_mm = purlinEndPosition_mm
        _endCoordinates_mm = purlinStartPosition_mm
      Else
        _startCoordinates_mm = purlinStartPosition_mm
        _endCoordinates_mm = purlinEndPosition_mm
      End If
    Else
      If startSupportLine.StartPoint.Y > startSupportLine.EndPoint.Y Then
        _startCoordinates_mm = purlinStartPosition_mm
        _endCoordinates_mm = purlinEndPosition_mm
      Else
        _startCoordinates_mm = purlinEndPosition_mm
        _endCoordinates_mm = purlinStartPosition_mm
      End If
    End If

    ' A start Y below the left apex makes this a left-hand purlin; a start Y at or beyond it makes
    ' it right-hand.
    If _startCoordinates_mm.Y < _leftHandApexY_mm Then
      _bayPosition = BayPositions.LeftHand
    Else
      _bayPosition = BayPositions.RightHand
    End If

    Dim planDistance_mm As Double
    ' On-plan types are stored the same way as their on-slope counterparts, as a distance on
    ' slope.
    Select Case _distanceFromType
      Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = _leftHandApexY_mm - _startCoordinates_mm.Y
        Else
          planDistance_mm = _startCoordinates_mm.Y - _rightHandApexY_mm
        End If
      Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = _startCoordinates_mm.Y - _leftHandEavesY_mm
        Else
          planDistance_mm = _rightHandEavesY_mm - _startCoordinates_mm.Y
        End If
      Case DistanceFromTypes.SupportStartOnSlope, DistanceFromTypes.SupportStartOnPlan
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = _startCoordinates_mm.Y - _span1Bay.AlongLeftHandRafter.StartCoordinates_mm.Y
        Else
          planDistance_mm = _span1Bay.AlongRightHandRafter.StartCoordinates_mm.Y - _startCoordinates_mm.Y
        End If
    End Select

    ' The plan distance becomes a slope distance through the start support's own YZ slope, not the
    ' cached bay slope: a left apex at 10000, a start at 7000 and a 10 degree support give 3000 /
    ' 0.984808 = 3046.3.
    distanceFrom = planDistance_mm / Math.Cos(startSupportLine.AbsYZSlope_radiansR)
    _distanceFrom_mm = distanceFrom

    Return True

  End Function
  ''' <summary>
  ''' Finds where the purlin line at plan Y meets each support, lifted off the support by the
  ''' sheeting dimension. For each support it takes the plan run from the support's start to Y plus
  ''' the horizontal part of the offset, then the length along the support. X follows from the
  ''' support's plan skew. Z is the support's start Z plus the rise along it plus the vertical part
  ''' of the offset. Both supports use the start support's slope.
  ''' </summary>
  Public Sub PositionFromYOnPlan(ByVal yOnPlan_mm As Double, ByVal startSupportCoordinates_mm As Line3DR, ByVal endSupportCoordinates_mm As Line3DR, ByVal purlinSheetingDimension_mm As Double, ByRef purlinStartCoordinates_mm As Point3DR, ByRef purlinEndCoordinates_mm As Point3DR)
    Dim out, outY, outZ As Double

    Dim supportSlope_radians As Double = startSupportCoordinates_mm.AbsYZSlope_radiansR
    Dim sinSupportSlope As Double = Math.Sin(supportSlope_radians)
    Dim sheetingOffset_mm As Double = SheetingDimensionOffsetLength_mm(supportSlope_radians, purlinSheetingDimension_mm)

    outZ = SheetingDimensionOffsetHeight_mm(supportSlope_radians, purlinSheetingDimension_mm)

    ' e.g. a support starting at Y 0, with Y 3000, a slope of 10 degrees and a 100 mm dimension:
    ' 3000 + 17.36 = 3017.36 on plan, and 3063.9 along the support.
    outY = Math.Abs(startSupportCoordinates_mm.StartPoint.Y - yOnPlan_mm) + sheetingOffset_mm
    out = outY / Math.Cos(supportSlope_radians)

    Dim slopeBearing As Double = startSupportCoordinates_mm.AbsXYSlope_radiansR
    ' A support with no plan skew keeps its start X. Otherwise X moves by the plan run divided by
    ' the tangent of the skew angle.
    If slopeBearing = 0 Then
      purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X
    Else
      outY = outY / Math.Tan(slopeBearing)
      ' Comparing the summed end X of the two supports decides the direction of the shift. The
      ' end-support branch below applies the opposite sign, so the two points shift in opposite X
      ' directions.
      If (startSupportCoordinates_mm.StartPoint.X + startSupportCoordinates_mm.EndPoint.X) > (endSupportCoordinates_mm.StartPoint.X + endSupportCoordinates_mm.EndPoint.X) Then
        purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X - outY
      Else
        purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X + outY
      End If
    End If
    purlinStartCoordinates_mm.Y = yOnPlan_mm
    outY = sinSupportSlope * out

    ' The rise is sin × length along the support = 0.173648 × 3063.9 = 532.0, and the vertical
    ' offset of 98.5 is added on top.
    purlinStartCoordinates_mm.Z = startSupportCoordinates_mm.StartPoint.Z + outY + outZ


    outY = Math.Abs(endSupportCoordinates_mm.StartPoint.Y - yOnPlan_mm) + sheetingOffset_mm
    out = outY / Math.Cos(supportSlope_radians)

    slopeBearing = endSupportCoordinates_mm.AbsXYSlope_radiansR
    If slopeBearing = 0 Then
      purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X
    Else
      outY = outY / Math.Tan(slopeBearing)
      If (startSupportCoordinates_mm.StartPoint.X + startSupportCoordinates_mm.EndPoint.X) > (endSupportCoordinates_mm.StartPoint.X + endSupportCoordinates_mm.EndPoint.X) Then
        purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X + outY
      Else
        purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X - outY
      End If
    End If
    purlinEndCoordinates_mm.Y = yOnPlan_mm

    outY = sinSupportSlope * out
    purlinEndCoordinates_mm.Z = endSupportCoordinates_mm.StartPoint.Z + outY + outZ

  End Sub


  ''' <summary>
  ''' X counterpart of PositionFromY for purlins across the bays. It uses the XZ slope for the
  ''' distance and the YX skew for the Y shift.
  ''' </summary>
  Public Function PositionFromX(ByVal x_mm As Double) As Boolean
    Dim startSupportingMember As BaySupport = StartSupportingMemberAtPointAcross(x_mm)
    Dim endSupportingMember As BaySupport = EndSupportingMemberAtPointAcross(x_mm)
    If startSupportingMember Is Nothing OrElse endSupportingMember Is Nothing Then Return False
    Dim distanceFrom As Double
    Dim rafterSheetingDimension_mm As Double = _parentBuildingDimensions.RoofSheetingDimension_mm + (_parentBuildingDimensions.RoofRafterSectionDepth / 2)

    Dim startSupportLine As Line3DR
    Dim endSupportLine As Line3DR
    Dim purlinStartPosition_mm As Point3DR
    Dim purlinEndPosition_mm As Point3DR

    startSupportLine = New Line3DR(startSupportingMember.StartCoordinates_mm, startSupportingMember.EndCoordinates_mm)
    endSupportLine = New Line3DR(endSupportingMember.StartCoordinates_mm, endSupportingMember.EndCoordinates_mm)
    ' As in PositionFromY, the start-support point comes back in purlinEndPosition_mm.
    PositionFromXOnPlan(x_mm, startSupportLine, endSupportLine, rafterSheetingDimension_mm, purlinEndPosition_mm, purlinStartPosition_mm)

    ' Here the start-support point becomes the start exactly when _backOfWebFacingApex differs
    ' from (start support's start X > its end X), which is the opposite pairing to PositionFromY.
    If _backOfWebFacingApex Then
      If startSupportLine.StartPoint.X > startSupportLine.EndPoint.X Then
        _startCoordinates_mm = purlinStartPosition_mm
        _endCoordinates_mm = purlinEndPosition_mm
      Else
        _startCoordinates_mm = purlinEndPosition_mm
        _endCoordinates_mm = purlinStartPosition_mm
      End If
    Else
      If startSupportLine.StartPoint.X > startSupportLine.EndPoint.X Then
        _startCoordinates_mm = purlinEndPosition_mm
        _endCoordinates_mm = purlinStartPosition_mm
      Else
        _startCoordinates_mm = purlinStartPosition_mm
        _endCoordinates_mm = purlinEndPosition_mm
      End If
    End If
    ' Same side rule as along the bays, applied to X against the left apex.
    If _startCoordinates_mm.X < _leftHandApexX_mm Then
      _bayPosition = BayPositions.LeftHand
    Else
      _bayPosition = BayPositions.RightHand
    End If

    Dim planDistance_mm As Double
    Select Case _distanceFromType
      Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = _leftHandApexX_mm - _startCoordinates_mm.X
        Else
          planDistance_mm = _startCoordinates_mm.X - _rightHandApexX_mm
        End If
      Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = _startCoordinates_mm.X - _leftHandEavesX_mm
        Else
          planDistance_mm = _rightHandEavesX_mm - _startCoordinates_mm.X
        End If
    End Select

    ' Uses the start support's XZ slope to turn the plan distance into a slope distance.
    distanceFrom = planDistance_mm / Math.Cos(startSupportLine.AbsXZSlope_radiansR)
    _distanceFrom_mm = distanceFrom

    Return True

  End Function
  ''' <summary>
  ''' Mirror of PositionFromYOnPlan with X and Y swapped: X is fixed to the given value, and Y is
  ''' shifted by the support's plan skew.
  ''' </summary>
  Public Sub PositionFromXOnPlan(ByVal xOnPlan_mm As Double, ByVal startSupportCoordinates_mm As Line3DR, ByVal endSupportCoordinates_mm As Line3DR, ByVal purlinSheetingDimension_mm As Double, ByRef purlinStartCoordinates_mm As Point3DR, ByRef purlinEndCoordinates_mm As Point3DR)
    Dim out, outX, outZ As Double

    Dim supportSlope_radians As Double = startSupportCoordinates_mm.AbsXZSlope_radiansR
    Dim sinSupportSlope As Double = Math.Sin(supportSlope_radians)
    Dim sheetingOffset_mm As Double = SheetingDimensionOffsetLength_mm(supportSlope_radians, purlinSheetingDimension_mm)

    outZ = SheetingDimensionOffsetHeight_mm(supportSlope_radians, purlinSheetingDimension_mm)

    outX = Math.Abs(startSupportCoordinates_mm.StartPoint.X - xOnPlan_mm) + sheetingOffset_mm
    out = outX / Math.Cos(supportSlope_radians)

    Dim slopeBearing As Double = startSupportCoordinates_mm.AbsYXSlope_radiansR
    purlinStartCoordinates_mm.X = xOnPlan_mm
    If slopeBearing = 0 Then
      purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y
    Else
      outX = outX / Math.Tan(slopeBearing)
      If (startSupportCoordinates_mm.StartPoint.Y + startSupportCoordinates_mm.EndPoint.Y) > (endSupportCoordinates_mm.StartPoint.Y + endSupportCoordinates_mm.EndPoint.Y) Then
        purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y - outX
      Else
        purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y + outX
      End If
    End If
    outX = sinSupportSlope * out

    purlinStartCoordinates_mm.Z = startSupportCoordinates_mm.StartPoint.Z + outX + outZ


    outX = Math.Abs(endSupportCoordinates_mm.StartPoint.X - xOnPlan_mm) + sheetingOffset_mm
    out = outX / Math.Cos(supportSlope_radians)

    slopeBearing = endSupportCoordinates_mm.AbsYXSlope_radiansR
    purlinEndCoordinates_mm.X = xOnPlan_mm
    If slopeBearing = 0 Then
      purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y
    Else
      outX = outX / Math.Tan(slopeBearing)
      If (startSupportCoordinates_mm.StartPoint.Y + startSupportCoordinates_mm.EndPoint.Y) > (endSupportCoordinates_mm.StartPoint.Y + endSupportCoordinates_mm.EndPoint.Y) Then
        purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y + outX
      Else
        purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y - outX
      End If
    End If

    outX = sinSupportSlope * out
    purlinEndCoordinates_mm.Z = endSupportCoordinates_mm.StartPoint.Z + outX + outZ

  End Sub

  ''' <summary>
  ''' Turns a distance into a plan coordinate and places the purlin there. The distance is scaled by
  ''' the cached slope cosine, then measured from the chosen line on the chosen side. On the left
  ''' side Y grows from eaves to apex; on the right side it grows from apex to eaves. Left side,
  ''' apex, 3046.3 at 10 degrees gives 3000, so Y = left apex Y - 3000. PositionFromY/X then
  ''' recompute _distanceFrom_mm from the coordinate actually reached.
  ''' </summary>
  Public Function PositionFromDistance(ByVal bayPosition As BayPositions, ByVal distanceFromType As DistanceFromTypes, ByVal distance_mm As Double) As Boolean
    Dim distance_bay_mm As Double = _baySlope_cos * distance_mm
    If _isAlongTheBuildingBays Then
      Dim y_mm As Double
      Select Case distanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
          If bayPosition = BayPositions.LeftHand Then
            y_mm = _leftHandApexY_mm - distance_bay_mm
          Else
            y_mm = distance_bay_mm + _rightHandApexY_mm
          End If
        Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
          If bayPosition = BayPositions.LeftHand Then
            y_mm = distance_bay_mm + _leftHandEavesY_mm
          Else
            y_mm = _rightHandEavesY_mm - distance_bay_mm
          End If
        Case DistanceFromTypes.SupportStartOnSlope, DistanceFromTypes.SupportStartOnPlan
          If bayPosition = BayPositions.LeftHand Then
            y_mm = distance_bay_mm + _span1Bay.AlongLeftHandRafter.StartCoordinates_mm.Y
          Else
            y_mm = _span1Bay.AlongRightHandRafter.StartCoordinates_mm.Y - distance_bay_mm
          End If
      End Select
      Return PositionFromY(y_mm)
    Else
      Dim x_mm As Double
      Select Case distanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
          If bayPosition = BayPositions.LeftHand Then
            x_mm = _leftHandApexX_mm - distance_bay_mm
          Else
            x_mm = distance_bay_mm + _rightHandApexX_mm
          End If
        Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
          If bayPosition = BayPositions.LeftHand Then
            x_mm = distance_bay_mm + _leftHandEavesX_mm
          Else
            x_mm = _rightHandEavesX_mm - distance_bay_mm
          End If
      End Select
      Return PositionFromX(x_mm)
    End If
  End Function

  ''' <summary>
  ''' The first span's bay supplies the start support.
  ''' </summary>
  Public Function StartSupportingMemberAtPointAlong(ByVal y_mm As Double) As BaySupport
    Return _span1Bay.PurlinBaySupportAtPointAlong(y_mm)
  End Function
  ''' <summary>
  ''' The end support lies two bays ahead for a double span and one bay ahead for a single span.
  ''' Past the last bay, the last bay's excluded support is used; otherwise the end bay's support is
  ''' used, falling back to the excluded support of the bay before it. With bays 0 to 4, a double
  ''' span from bay 3 gives index 5, so bay 4's excluded support is used.
  ''' </summary>
  Public Function EndSupportingMemberAtPointAlong(ByVal y_mm As Double) As BaySupport
    Dim baysCountMinus1 As Integer = _parentBays.Count - 1
    Dim span1BayIndex As Integer = _span1Bay.Index
    Dim endBayIndex As Integer
    Select Case _spanType
      Case SpanTypes.DoubleSpan
        endBayIndex = span1BayIndex + 2
      Case SpanTypes.SingleSpan
        endBayIndex = span1BayIndex + 1
    End Select
    Dim endBay As BaySupport
    If endBayIndex > baysCountMinus1 Then
      endBay = _parentBays.Item(baysCountMinus1).ExcludedPurlinBaySupportAtPointAlong(y_mm)
    Else
      endBay = _parentBays.Item(endBayIndex).PurlinBaySupportAtPointAlong(y_mm)
      If endBay Is Nothing Then endBay = _parentBays.Item(endBayIndex - 1).ExcludedPurlinBaySupportAtPointAlong(y_mm)
    End If
    Return endBay
  End Function

  Public Function StartSupportingMemberAtPointAcross(ByVal x_mm As Double) As BaySupport
    Return _span1Bay.PurlinBaySupportAtPointAcross(x_mm)
  End Function
  Public Function EndSupportingMemberAtPointAcross(ByVal x_mm As Double) As BaySupport
    Dim baysCountMinus1 As Integer = _parentBays.Count - 1
    Dim span1BayIndex As Integer = _span1Bay.Index
    Dim endBayIndex As Integer
    Select Case _spanType
      Case SpanTypes.DoubleSpan
        endBayIndex = span1BayIndex + 2
      Case SpanTypes.SingleSpan
        endBayIndex = span1BayIndex + 1
    End Select
    Dim endBay As BaySupport
    If endBayIndex > baysCountMinus1 Then
      endBay = _parentBays.Item(baysCountMinus1).ExcludedPurlinBaySupportAtPointAcross(x_mm)
    Else
      endBay = _parentBays.Item(endBayIndex).PurlinBaySupportAtPointAcross(x_mm)
      If endBay Is Nothing Then endBay = _parentBays.Item(endBayIndex - 1).ExcludedPurlinBaySupportAtPointAcross(x_mm)
    End If

    Return endBay
  End Function
  ''' <summary>
  ''' The sheeting dimension is an offset square to the sloping support, split into a horizontal
  ''' part (sin) and a vertical part (cos): 100 mm at 10 degrees gives 17.36 and 98.48.
  ''' </summary>
  Public Function SheetingDimensionOffsetLength_mm(ByVal supportSlope_radians As Double, ByVal sheetingDimension_mm As Double) As Double
    Return Math.Sin(supportSlope_radians) * sheetingDimension_mm
  End Function
  Public Function SheetingDimensionOffsetHeight_mm(ByVal supportSlope_radians As Double, ByVal sheetingDimension_mm As Double) As Double
    Return Math.Cos(supportSlope_radians) * sheetingDimension_mm
  End Function

  ''' <summary>
  ''' Rebuilds the purlin's plan coordinate from its stored side, type and distance, then measures
  ''' that coordinate from the reference line asked for. On-slope answers are divided by the cached
  ''' cosine and on-plan answers are not. Left side, 2000 on slope from the eaves, 10 degrees and an
  ''' apex 8000 beyond the eaves: the plan distance is 1969.6, so the answer is 6030.4 from the apex
  ''' on plan and 6123.4 on slope.
  ''' </summary>
  Public Function Distance_mm(ByVal returnDistanceFromType As DistanceFromTypes) As Double
    Dim distance_bay_mm As Double = _baySlope_cos * _distanceFrom_mm
    Dim result_mm As Double

    If _isAlongTheBuildingBays Then
      Dim y_mm As Double
      Select Case _distanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            y_mm = _leftHandApexY_mm - distance_bay_mm
          Else
            y_mm = distance_bay_mm + _rightHandApexY_mm
          End If
        Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            y_mm = distance_bay_mm + _leftHandEavesY_mm
          Else
            y_mm = _rightHandEavesY_mm - distance_bay_mm
          End If
        Case DistanceFromTypes.SupportStartOnSlope, DistanceFromTypes.SupportStartOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            y_mm = distance_bay_mm + _span1Bay.AlongLeftHandRafter.StartCoordinates_mm.Y
          Else
            y_mm = _span1Bay.AlongRightHandRafter.StartCoordinates_mm.Y - distance_bay_mm
          End If
      End Select

      Select Case returnDistanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            result_mm = _leftHandApexY_mm - y_mm
          Else
            result_mm = y_mm - _rightHandApexY_mm
          End If
        Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            result_mm = y_mm - _leftHandEavesY_mm
          Else
            result_mm = _rightHandEavesY_mm - y_mm
          End If
        Case DistanceFromTypes.SupportStartOnSlope, DistanceFromTypes.SupportStartOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            result_mm = y_mm - _span1Bay.AlongLeftHandRafter.StartCoordinates_mm.Y
          Else
            result_mm = _span1Bay.AlongRightHandRafter.StartCoordinates_mm.Y - y_mm
          End If
      End Select

      Select Case returnDistanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.SupportStartOnSlope
          Return result_mm / _baySlope_cos
        Case DistanceFromTypes.ApexToEavesOnPlan, DistanceFromTypes.EavesToApexOnPlan, DistanceFromTypes.SupportStartOnPlan
          Return result_mm
      End Select
      ' Reached only for a type outside the six listed.
      Return 0
    Else
      Dim x_mm As Double
      Select Case DistanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            x_mm = _leftHandApexX_mm - distance_bay_mm
          Else
            x_mm = distance_bay_mm + _rightHandApexX_mm
          End If
        Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            x_mm = distance_bay_mm + _leftHandEavesX_mm
          Else
            x_mm = _rightHandEavesX_mm - distance_bay_mm
          End If
      End Select

      Select Case returnDistanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.ApexToEavesOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            result_mm = _leftHandApexX_mm - x_mm
          Else
            result_mm = x_mm - _rightHandApexX_mm
          End If
        Case DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.EavesToApexOnPlan
          If _bayPosition = BayPositions.LeftHand Then
            result_mm = x_mm - _leftHandEavesX_mm
          Else
            result_mm = _rightHandEavesX_mm - x_mm
          End If
      End Select

      Select Case returnDistanceFromType
        Case DistanceFromTypes.ApexToEavesOnSlope, DistanceFromTypes.EavesToApexOnSlope, DistanceFromTypes.SupportStartOnSlope
          Return result_mm / _baySlope_cos
        Case DistanceFromTypes.ApexToEavesOnPlan, DistanceFromTypes.EavesToApexOnPlan, DistanceFromTypes.SupportStartOnPlan
          Return result_mm
      End Select
      Return 0
    End If
  End Function
  ''' <summary>
  ''' The slope distance a purlin at plan Y would have, without moving this one; -1 when either
  ''' support is missing. Only the on-slope apex and eaves types set a plan distance, so every other
  ''' type returns 0.
  ''' </summary>
  Public Function DistanceFromY(ByVal y_mm As Double, ByVal distanceFromType As DistanceFromTypes) As Double
    Dim startSupportingMember As BaySupport = StartSupportingMemberAtPointAlong(y_mm)
    Dim endSupportingMember As BaySupport = EndSupportingMemberAtPointAlong(y_mm)
    If startSupportingMember Is Nothing OrElse endSupportingMember Is Nothing Then Return -1
    Dim distanceFrom As Double
    Dim planDistance_mm As Double

    Dim supportLine As Line3DR
    supportLine = New Line3DR(startSupportingMember.StartCoordinates_mm, startSupportingMember.EndCoordinates_mm)

    Select Case distanceFromType
      Case DistanceFromTypes.ApexToEavesOnSlope
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = _leftHandApexY_mm - y_mm
        Else
          planDistance_mm = y_mm - _rightHandApexY_mm
        End If
      Case DistanceFromTypes.EavesToApexOnSlope
        If _bayPosition = BayPositions.LeftHand Then
          planDistance_mm = y_mm - _leftHandEavesY_mm
        Else
          planDistance_mm = _rightHandEavesY_mm - y_mm
        End If
    End Select

    distanceFrom = planDistance_mm / Math.Cos(supportLine.AbsYZSlope_radiansR)

    Return distanceFrom

  End Function

  ''' <summary>
  ''' Gathers this purlin's loads and finds its worst combinations. The wind loads are worked out
  ''' for this purlin on the shared wind object. Each load factor then gets one applied-load entry
  ''' holding unfactored and factored values; wind entries also carry the four face values. Each
  ''' selected combination totals its entries, and the greatest downward and upward totals are kept.
  ''' The cover zone on plan is taken once, for the snow drift look-up.
  ''' </summary>
  Public Sub UpdateAppliedLoads()

    Dim sharedProject As Project = Project.SharedInstance
    Dim overallAppliedWindLoads As OverallAppliedWindLoads = sharedProject.OverallAppliedWindLoads
    Dim snowLoadCases As SnowLoadCases = sharedProject.SnowLoadCases

    Dim coverZoneOnPlan As Polygon2DF = Me.CoverZoneOnPlanToPolygon2DF
    ' Must run before the load factor loop, which reads the pressure and uplift results from the
    ' same shared object.
    overallAppliedWindLoads.CalculateUnfactoredAppliedWindLoads(_parentFrame.Index, Me, _isAlongTheBuildingBays)
    ' A fresh collection is made on each call, so entries from earlier calls do not linger.
    _bayPurlinAppliedLoads = New BayPurlinAppliedLoads(Me)

    Dim loadFactorValue As Double
    Dim unfactoredLoad_kNm2 As Double
    Dim factoredLoad_kNm2 As Double
    Dim bayPurlinAppliedLoad As BayPurlinAppliedLoad
    Dim unfactoredAppliedWindLoads As UnfactoredAppliedWindLoads
    For Each loadFactor As LoadFactor In Project.SharedInstance.LoadFactors
      bayPurlinAppliedLoad = New BayPurlinAppliedLoad
      loadFactorValue = loadFactor.Value
      Select Case loadFactor.AssociatedLoad
        Case LoadFactor.AssociatedLoads.Dead
          unfactoredLoad_kNm2 = _unfactoredDeadLoad_kNm2
        Case LoadFactor.AssociatedLoads.Service
          ' Service and superimposed loads are scaled by the slope cosine, while dead load is used
          ' as given: 0.6 at 10 degrees becomes 0.591.
          unfactoredLoad_kNm2 = _unfactoredServiceLoad_kNm2 * _baySlope_cos
        Case LoadFactor.AssociatedLoads.Superimposed
          unfactoredLoad_kNm2 = _unfactoredSuperimposedLoad_kNm2 * _baySlope_cos
        Case LoadFactor.AssociatedLoads.WindPressure
          unfactoredAppliedWindLoads = overallAppliedWindLoads.UnfactoredPressureLoads
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face1_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face1_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face1_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face2_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face2_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face2_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face3_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face3_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face3_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face4_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face4_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face4_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_WorstCase_kNm2
          ' The worst face value is also kept on the purlin, for the deflection checks.
          _unfactoredWindPressureLoad_kNm2 = unfactoredLoad_kNm2
        Case LoadFactor.AssociatedLoads.WindUplift
          unfactoredAppliedWindLoads = overallAppliedWindLoads.UnfactoredUpliftLoads
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face1_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face1_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face1_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face2_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face2_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face2_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face3_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face3_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face3_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_Face4_kNm2
          bayPurlinAppliedLoad.UnfactoredLoad_Face4_kNm2 = unfactoredLoad_kNm2
          bayPurlinAppliedLoad.FactoredLoad_Face4_kNm2 = unfactoredLoad_kNm2 * loadFactorValue
          unfactoredLoad_kNm2 = unfactoredAppliedWindLoads.UnfactoredLoad_WorstCase_kNm2
          _unfactoredWindUpliftLoad_kNm2 = unfactoredLoad_kNm2
        Case LoadFactor.AssociatedLoads.SnowDrift
          ' The worst snow case over this purlin's cover zone, scaled by the slope cosine.
          unfactoredLoad_kNm2 = snowLoadCases.WorstCase_UnfactoredSnowLoad_kNm2(Me, coverZoneOnPlan, _bayPosition) * _baySlope_cos

      End Select
      With bayPurlinAppliedLoad
        .LoadFactorReference = loadFactor.Reference
        .loadFactorValue = loadFactorValue
        .AssociatedLoad = loadFactor.AssociatedLoad
        .UnfactoredLoad_WorstCase_kNm2 = unfactoredLoad_kNm2
        ' e.g. 0.5 unfactored with a factor of 1.5 gives 0.75 factored.
        .FactoredLoad_WorstCase_kNm2 = unfactoredLoad_kNm2 * loadFactorValue

        ' Entries are read back by load factor reference when the combinations are totalled below.
        _bayPurlinAppliedLoads.Add(bayPurlinAppliedLoad)
      End With
    Next
    Dim applyWindPressuresToPurlins As Boolean = overallAppliedWindLoads.ApplyWindPressuresToPurlins

    'Instead of checking each purlin across the run to find out which uppermost or lowermost failed, just check the one that is being looked at
    _worstCaseAppliedLoadCombination_Unfactored_Downward_kNm2 = 0
    _worstCaseAppliedLoadCombination_Unfactored_Upward_kNm2 = 0
    _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 = 0
    _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 = 0
    Dim criticalDeadFactor As Double
    Dim totalUnfactoredLoad_kNm2 As Double
    Dim totalFactoredLoad_kNm2 As Double
    For Each loadCombination As LoadCombination In Project.SharedInstance.LoadCombinations
      If loadCombination.Selected Then
        ' -1 marks a combination with no dead-load entry, so that combination does not replace the
        ' stored critical factor.
        criticalDeadFactor = -1
        totalUnfactoredLoad_kNm2 = 0
        totalFactoredLoad_kNm2 = 0
        For Each loadCombinationFactor As LoadCombinationFactor In loadCombination.LoadCombinationFactors
          ' Wind pressure entries join a combination only when the wind settings say pressures
          ' apply to purlins.
          If applyWindPressuresToPurlins OrElse loadCombinationFactor.AssociatedLoad <> LoadFactor.AssociatedLoads.WindPressure Then
            bayPurlinAppliedLoad = _bayPurlinAppliedLoads(loadCombinationFactor.LoadFactorReference)
            If bayPurlinAppliedLoad.AssociatedLoad = LoadFactor.AssociatedLoads.Dead Then
              ' When a combination holds more than one dead-load entry, the factor of the last one
              ' is kept.
              criticalDeadFactor = bayPurlinAppliedLoad.loadFactorValue
            End If
            unfactoredLoad_kNm2 = bayPurlinAppliedLoad.UnfactoredLoad_WorstCase_kNm2
            factoredLoad_kNm2 = bayPurlinAppliedLoad.FactoredLoad_WorstCase_kNm2
            If factoredLoad_kNm2 <> 0 Then ' if it is zero the the loadFactor is probably missing or not used
              ' Subtraction lets a combination net loads against each other: an uplift of 1.5
              ' minus a dead load of 0.27 gives 1.23.
              Select Case loadCombinationFactor.Operator
                Case LoadCombinationFactor.Operators.Addition
                  totalUnfactoredLoad_kNm2 += unfactoredLoad_kNm2
                  totalFactoredLoad_kNm2 += factoredLoad_kNm2
                Case LoadCombinationFactor.Operators.Subtraction
                  totalUnfactoredLoad_kNm2 -= unfactoredLoad_kNm2
                  totalFactoredLoad_kNm2 -= factoredLoad_kNm2
              End Select
            End If
          End If

        Next
        ' A total must strictly beat the stored worst, which starts at 0, so combinations of 0 or
        ' less never count. If none is positive, the worst stays 0 and the critical dead-load
        ' factor keeps its earlier value. Every combination not marked downward is counted on the
        ' upward side.
        If loadCombination.AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward Then
          If totalFactoredLoad_kNm2 > _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 Then
            _worstCaseAppliedLoadCombination_Unfactored_Downward_kNm2 = totalUnfactoredLoad_kNm2
            _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 = totalFactoredLoad_kNm2
            If criticalDeadFactor <> -1 Then Me._criticalDeadLoadFactor = criticalDeadFactor
          End If
        Else
          If totalFactoredLoad_kNm2 > _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 Then
            _worstCaseAppliedLoadCombination_Unfactored_Upward_kNm2 = totalUnfactoredLoad_kNm2
            _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 = totalFactoredLoad_kNm2
          End If
        End If
      End If
    Next

  End Sub

  ''' <summary>
  ''' Picks the first section in the catalogue's weight-sorted list, or the first one of the
  ''' required depth when selection is restricted. When nothing matches, the current section stays.
  ''' </summary>
  Public Sub DefaultSection()
    Dim availableMultibeamSection As Solrorel.Sections.MultibeamSection
    For Each availableMultibeamSection In Solrorel.Sections.Sections.SharedInstance.MultibeamSectionsSortedByWeight
      If _restrictSectionSelection Then
        If _restrictToSectionDepth = availableMultibeamSection.SectionDepth_mm Then
          Me.SetSectionName(availableMultibeamSection.SectionReference)
          Exit Sub
        End If
      Else
        Me.SetSectionName(availableMultibeamSection.SectionReference)
        Exit Sub
      End If
    Next
  End Sub

  ''' <summary>
  ''' Chooses the first section, in weight-sorted order, that passes every check for this purlin.
  ''' Loads are refreshed first, and the spans, centres and sleeving stay fixed for the whole
  ''' search. Each candidate is made the selected section, given its restraints and checked by the
  ''' routine for the system type; the first one to come back Passed ends the search. If none
  ''' passes, _sectionFailed stays True and the last candidate that got past the depth filters stays
  ''' selected.
  ''' </summary>
  Public Sub SelectSection()
    UpdateAppliedLoads()

    Dim downwardDeflectionLimit As Integer = _deflectionLimit_Downward
    Dim upwardDeflectionLimit As Integer = _deflectionLimit_Upward
    Dim firstSpan_mm As Double = Span1_mm
    Dim span1_m As Double = firstSpan_mm / 1000
    ' This is 0 for single-span lengths, so the longest span is then the first span.
    Dim secondSpan_mm As Double = Span2_mm
    Dim span2_m As Double = secondSpan_mm / 1000
    Dim longestspan_mm As Double = Math.Max(firstSpan_mm, secondSpan_mm)
    Dim longestspan_m As Double = longestspan_mm / 1000
    Dim equalSpan As Boolean = Me.IsEqualSpan(firstSpan_mm, secondSpan_mm)
    ' The purlin's load width is passed on to the checks as its centres.
    Dim centres_mm As Double = CoverWidthOnSlope_mm
    Dim centres_m As Double = centres_mm / 1000
    Dim considerSleeves As Boolean = Me.Sleeved
    Dim applyP300SectionConditions As Boolean = False
    ' Sections 300 mm deep or more are considered only when the longest span exceeds the
    ' catalogue's minimum span for them.
    If Solrorel.Sections.Sections.SharedInstance.MultibeamSections.MinimumSpanForP3xxSections_mm < longestspan_mm Then
      applyP300SectionConditions = True
    End If


    Dim restrictSelection As Boolean = _restrictSectionSelection
    Dim restrictToDepth As Integer = _restrictToSectionDepth
    ' Internal purlins must share the depth of the run's start purlin, so that purlin needs a
    ' selected section before this runs.
    Dim useSectionOfOtherBay As Boolean = (Me.BayLocation = BayLocations.InternalBay)
    Dim otherBayPurlin As BayPurlin = Nothing
    Dim otherSection As Solrorel.Sections.MultibeamSection

    If useSectionOfOtherBay Then
      restrictSelection = True
      otherSection = Me.StartPurlin.SelectedSection
      restrictToDepth = otherSection.SectionDepth_mm
    Else
      ' For an external purlin, the run's purlin is looked for in the next bay, then in the bay
      ' after, since a double span purlin covers two bays. Each look-up is made only when that
      ' bay exists.
      Dim otherBayIndex As Integer = _startBayIndex
      otherBayIndex += 1
      If otherBayIndex < _parentBays.Count Then
        For Each testBayPurlin As BayPurlin In _parentBays.Item(otherBayIndex).BayPurlins
          If testBayPurlin.StartBayIndex = _startBayIndex AndAlso testBayPurlin.StartPurlinID = _startPurlinID Then
            otherBayPurlin = testBayPurlin
            Exit For
          End If
        Next
      End If
      If otherBayPurlin Is Nothing AndAlso otherBayIndex + 1 < _parentBays.Count Then
        otherBayIndex += 1
        For Each testBayPurlin As BayPurlin In _parentBays.Item(otherBayIndex).BayPurlins
          If testBayPurlin.StartBayIndex = _startBayIndex AndAlso testBayPurlin.StartPurlinID = _startPurlinID Then
            otherBayPurlin = testBayPurlin
            Exit For
          End If
        Next
      End If
      ' A run with no member in the next two bays is checked against this purlin itself.
      If otherBayPurlin Is Nothing Then otherBayPurlin = Me
    End If

    _sectionFailed = True
    For Each multibeamSection As Solrorel.Sections.MultibeamSection In Solrorel.Sections.Sections.SharedInstance.MultibeamSectionsSortedByWeight
      ' Sections shallower than 300 mm are always eligible.
      If applyP300SectionConditions OrElse multibeamSection.SectionDepth_mm < 300 Then
        If Not restrictSelection OrElse restrictToDepth = multibeamSection.SectionDepth_mm Then
          SetSectionName(multibeamSection.SectionReference)
          Dim windUpliftModificationFactorApplicable As Boolean = multibeamSection.WindUpliftModificationFactorApplicable(longestspan_m, Me._baySlope_degrees)
          ' The restraint type depends on the centres, and the restraint count on the longest span
          ' and the slope. Both are stored on the purlin as each candidate is tried.
          _restraintType = multibeamSection.RestraintType(centres_m)
          _selectedNumberOfRestraints = multibeamSection.RecommendedNumberOfRestraints(longestspan_m, _baySlope_degrees, False)

          Dim windPressureOK As Boolean = True
          If windUpliftModificationFactorApplicable Then
            ' A warning text starting with ERROR rules the section out without running the checks,
            ' although it has already been made the selected section.
            If multibeamSection.WarningMessage2(_selectedNumberOfRestraints, longestspan_m, _baySlope_degrees, False).StartsWith("ERROR") Then windPressureOK = False
          End If
          If windPressureOK Then
            Select Case _systemType
              Case SystemTypes.DoubleSpanSleeved, SystemTypes.SingleSpanSleeved
                UpdateSectionCapacityAndDeflection_DoubleSpan(multibeamSection, longestspan_mm, longestspan_m, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves, equalSpan)
              Case SystemTypes.SingleSpanLengths
                UpdateSectionCapacityAndDeflection_SingleSpan(multibeamSection, longestspan_mm, longestspan_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves)
              Case SystemTypes.HeavyEndBayDoubleSpanLengths
                If useSectionOfOtherBay Then
                  UpdateSectionCapacityAndDeflection_DoubleSpanContinuousInternal(otherSection, multibeamSection, longestspan_mm, longestspan_m, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves, equalSpan)
                Else
                  ' Selects the other purlin's section first, and does so once for every candidate
                  ' tried here. The other purlin's own search starts from the same bay and reaches
                  ' itself first when it is the run's only member in its bay, so the nesting goes
                  ' one level deep.
                  If otherBayPurlin IsNot Me Then otherBayPurlin.SelectSection()
                  UpdateSectionCapacityAndDeflection_DoubleSpanContinuousExternal(multibeamSection, otherBayPurlin.SelectedSection, longestspan_mm, longestspan_m, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves, equalSpan)
                End If
              Case SystemTypes.HeavyEndBaySingleSpanLengths
                If useSectionOfOtherBay Then
                  UpdateSectionCapacityAndDeflection_SingleSpanContinuousInternal(otherSection, multibeamSection, longestspan_mm, longestspan_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves)
                Else
                  If otherBayPurlin IsNot Me Then otherBayPurlin.SelectSection()
                  UpdateSectionCapacityAndDeflection_SingleSpanContinuousExternal(multibeamSection, otherBayPurlin.SelectedSection, longestspan_mm, longestspan_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves)

                End If
            End Select
            ' Only a clean result ends the loop.
            If _sectionCondition = SectionConditions.Passed Then
              _sectionFailed = False
              Exit For
            End If
          End If
        End If
      End If
    Next

  End Sub

  ''' <summary>
  ''' Rechecks the current section without searching. It uses the worst combinations stored by an
  ''' earlier UpdateAppliedLoads and does not call it, so refresh the loads first when they may have
  ''' changed. The current section must not be Nothing.
  ''' </summary>
  Public Sub UpdateSection()
    Dim downwardDeflectionLimit As Integer = _deflectionLimit_Downward
    Dim upwardDeflectionLimit As Integer = _deflectionLimit_Upward
    Dim firstSpan_mm As Double = Span1_mm
    Dim span1_m As Double = firstSpan_mm / 1000
    Dim secondSpan_mm As Double = Span2_mm
    Dim span2_m As Double = secondSpan_mm / 1000
    Dim longestspan_mm As Double = Math.Max(firstSpan_mm, secondSpan_mm)
    Dim longestspan_m As Double = longestspan_mm / 1000
    Dim equalSpan As Boolean = Me.IsEqualSpan(firstSpan_mm, secondSpan_mm)
    Dim centres_mm As Double = CoverWidthOnSlope_mm
    Dim centres_m As Double = centres_mm / 1000
    Dim considerSleeves As Boolean = Me.Sleeved

    Dim useSectionOfOtherBay As Boolean = (Me.BayLocation = BayLocations.InternalBay)
    Dim otherBayPurlin As BayPurlin = Nothing
    Dim otherSection As Solrorel.Sections.MultibeamSection

    ' Unlike SelectSection, no depth restriction applies here; the start purlin's section is used
    ' only as the internal partner.
    If useSectionOfOtherBay Then
      otherSection = Me.StartPurlin.SelectedSection
    Else
      Dim otherBayIndex As Integer = _startBayIndex
      otherBayIndex += 1
      If otherBayIndex < _parentBays.Count Then
        For Each testBayPurlin As BayPurlin In _parentBays.Item(otherBayIndex).BayPurlins
          If testBayPurlin.StartBayIndex = _startBayIndex AndAlso testBayPurlin.StartPurlinID = _startPurlinID Then
            otherBayPurlin = testBayPurlin
            Exit For
          End If
        Next
      End If
      If otherBayPurlin Is Nothing AndAlso otherBayIndex + 1 < _parentBays.Count Then
        otherBayIndex += 1
        For Each testBayPurlin As BayPurlin In _parentBays.Item(otherBayIndex).BayPurlins
          If testBayPurlin.StartBayIndex = _startBayIndex AndAlso testBayPurlin.StartPurlinID = _startPurlinID Then
            otherBayPurlin = testBayPurlin
            Exit For
          End If
        Next
      End If
      If otherBayPurlin Is Nothing Then otherBayPurlin = Me
    End If

    Dim multibeamSection As Solrorel.Sections.MultibeamSection = _selectedSection
    Dim windUpliftModificationFactorApplicable As Boolean = multibeamSection.WindUpliftModificationFactorApplicable(longestspan_m, Me._baySlope_degrees)
    _restraintType = multibeamSection.RestraintType(centres_m)
    _selectedNumberOfRestraints = multibeamSection.RecommendedNumberOfRestraints(longestspan_m, _baySlope_degrees, False)

    Select Case _systemType
      Case SystemTypes.DoubleSpanSleeved, SystemTypes.SingleSpanSleeved
        UpdateSectionCapacityAndDeflection_DoubleSpan(multibeamSection, longestspan_mm, longestspan_m, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves, equalSpan)
      Case SystemTypes.SingleSpanLengths
        UpdateSectionCapacityAndDeflection_SingleSpan(multibeamSection, longestspan_mm, longestspan_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves)
      Case SystemTypes.HeavyEndBayDoubleSpanLengths
        If useSectionOfOtherBay Then
          UpdateSectionCapacityAndDeflection_DoubleSpanContinuousInternal(otherSection, multibeamSection, longestspan_mm, longestspan_m, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves, equalSpan)
        Else
          ' This can change the other purlin's selected section as a side effect.
          If otherBayPurlin IsNot Me Then otherBayPurlin.SelectSection()
          UpdateSectionCapacityAndDeflection_DoubleSpanContinuousExternal(multibeamSection, otherBayPurlin.SelectedSection, longestspan_mm, longestspan_m, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves, equalSpan)
        End If
      Case SystemTypes.HeavyEndBaySingleSpanLengths
        If useSectionOfOtherBay Then
          UpdateSectionCapacityAndDeflection_SingleSpanContinuousInternal(otherSection, multibeamSection, longestspan_mm, longestspan_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves)
        Else
          If otherBayPurlin IsNot Me Then otherBayPurlin.SelectSection()
          UpdateSectionCapacityAndDeflection_SingleSpanContinuousExternal(multibeamSection, otherBayPurlin.SelectedSection, longestspan_mm, longestspan_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, considerSleeves)

        End If
    End Select

    ' Here the failure flag follows the condition both ways, whereas SelectSection only clears it.
    If _sectionCondition = SectionConditions.Passed Then
      _sectionFailed = False
    Else
      _sectionFailed = True
    End If
  End Sub

  ''' <summary>
  ''' Check for an external purlin of a heavy-end double-span run, paired with the internal
  ''' partner's section. Downward and upward capacities come from the external section, and snow
  ''' drift is checked against both spans beside the purlin. Deflections come from the continuous
  ''' external routines, and the span must lie in the section's recommended range. Each failing
  ''' check adds its flag to _sectionCondition.
  ''' </summary>
  Private Sub UpdateSectionCapacityAndDeflection_DoubleSpanContinuousExternal(ByVal externalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal internalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal span_mm As Double, ByVal span_m As Double, ByVal firstSpan_mm As Double, ByVal span1_m As Double, ByVal secondSpan_mm As Double, ByVal span2_m As Double, ByVal centres_mm As Double, ByVal centres_m As Double, ByVal windUpliftModificationFactorApplicable As Boolean, ByVal considerSleeves As Boolean, ByVal equalSpan As Boolean)
    Dim appliedSnowDriftAlongLoad_OnBayA As Double
    Dim appliedSnowDriftAlongLoad_OnBayB As Double

    _sectionCondition = SectionConditions.Passed

    'Check Capacities
    _ultimateCapacity_Downward_kNm2 = externalMultibeamSection.DoubleSpanContinuousExternal_UltimateCapacity_Downward_kNm2(span_mm, span_m, centres_mm, centres_m, _criticalDeadLoadFactor)
    If _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 > _ultimateCapacity_Downward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure

    If _unfactoredSnowDriftAlongLoad_kNm2 = 0 Then
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
    Else
      ' The run's last bay: start 0 with 6 spans gives 5.
      Dim purlinEndBayIndex As Integer = _startBayIndex + _numberOfBaySpans - 1

      ' Drift works on the two bay sizes at the run end nearest this purlin. They are in mm here
      ' and are passed in metres. A purlin in neither end zone passes zeros.
      If _bayIndex = _startBayIndex OrElse _bayIndex = _startBayIndex + 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(_startBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(_startBayIndex + 1).BaySize_mm
      ElseIf _bayIndex = purlinEndBayIndex OrElse _bayIndex = purlinEndBayIndex - 1 OrElse _bayIndex = purlinEndBayIndex - 2 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(purlinEndBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(purlinEndBayIndex - 1).BaySize_mm
      End If

      ' The two ratio fields go in as the last arguments, and the code reads them right after the
      ' call as its results.
      externalMultibeamSection.CalculateAppliedCapacity_SnowDriftAlong_Continuous(False, _ultimateCapacity_Downward_kNm2, externalMultibeamSection, internalMultibeamSection, _unfactoredSnowDriftAlongLoad_kNm2, _snowDriftAlongLength_m, span_m, span_mm, appliedSnowDriftAlongLoad_OnBayA / 1000, appliedSnowDriftAlongLoad_OnBayB / 1000, centres_m, _baySlope_cos, _unfactoredDeadLoad_kNm2, _unfactoredServiceLoad_kNm2, 1.4, 1.4, 1.05, _spanX_AppliedCapacity_SnowDriftAlong_Ratio, _spanY_AppliedCapacity_SnowDriftAlong_Ratio)

      ' Ratios are kept only for the spans this bay's purlin takes. A double span in the start bay
      ' or the second-last bay keeps both, one in the next bay in from either end keeps only span
      ' Y, and any other keeps none. For single spans, the end bays keep X and the bays next to
      ' them keep Y. With start 0 and a last bay of 5, a double span in bay 4 keeps both and one
      ' in bay 3 keeps Y.
      Select Case _spanType
        Case SpanTypes.DoubleSpan
          Select Case _bayIndex
            Case _startBayIndex, purlinEndBayIndex - 1
              'Do nothing
            Case _startBayIndex + 1, purlinEndBayIndex - 2
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case Else
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
          End Select
        Case SpanTypes.SingleSpan
          Select Case _bayIndex
            Case _startBayIndex, purlinEndBayIndex
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case _startBayIndex + 1, purlinEndBayIndex - 1
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case Else
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
          End Select
      End Select

      ' Either ratio above 1 counts as a downward capacity failure.
      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > 1 OrElse _spanY_AppliedCapacity_SnowDriftAlong_Ratio > 1 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure
    End If

    _ultimateCapacity_Upward_kNm2 = externalMultibeamSection.DoubleSpanContinuousExternal_UltimateCapacity_Upward_kNm2(span_mm, span_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, _selectedNumberOfRestraints, considerSleeves)
    If _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 > _ultimateCapacity_Upward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardCapacityFailure
    Dim appliedLoad_kNm2 As Double

    'check deflections
    'Downward Deflection
    appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
    _deflection_Downward_mm = externalMultibeamSection.ContinuousExternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    If _unfactoredWindPressureLoad_kNm2 = 0 Then
      _deflection_UpwardWindPressure_mm = 0
    Else
      'Upward Deflection - Wind Pressure
      Dim pressureLoad1_kNm2, pressureLoad2_kNm2 As Double
      ' The larger of two combinations is used, and the downward deflection routine works out the
      ' result: with wind 0.5 and the figures above, 1.249 against 1.191 gives 1.249.
      pressureLoad1_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos * 0.8) + (_unfactoredWindPressureLoad_kNm2 * 0.8)
      pressureLoad2_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
      appliedLoad_kNm2 = Math.Max(pressureLoad1_kNm2, pressureLoad2_kNm2)
      _deflection_UpwardWindPressure_mm = externalMultibeamSection.ContinuousExternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If
    If _unfactoredWindUpliftLoad_kNm2 = 0 Then
      _deflection_UpwardWindSuction_mm = 0
    Else
      'Upward Deflection - Wind Suction
      appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
      _deflection_UpwardWindSuction_mm = externalMultibeamSection.ContinuousExternal_UpwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If

    ' Each limit is the span over its divisor: 6000 mm allows 33.3 mm downward and 40 mm upward
    ' with the default divisors.
    If _deflection_Downward_mm > span_mm / _deflectionLimit_Downward Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardDeflectionExceeded
    If _deflection_UpwardWindPressure_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindPressureDeflectionExceeded
    If _deflection_UpwardWindSuction_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindSuctionDeflectionExceeded


    ' Spans outside the section's recommended range are flagged like the other failures, and the
    ' result is returned as usual.
    If span_m < externalMultibeamSection.MinimumRecommendedSpan_m OrElse span_m > externalMultibeamSection.MaximumRecommendedSpan_m Then _sectionCondition = _sectionCondition Or SectionConditions.NotPracticalSpan

  End Sub
  ''' <summary>
  ''' Internal purlin of a heavy-end double-span run. The steps match the external check, but
  ''' capacities and deflections come from the internal section and its internal routines.
  ''' </summary>
  Private Sub UpdateSectionCapacityAndDeflection_DoubleSpanContinuousInternal(ByVal externalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal internalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal span_mm As Double, ByVal span_m As Double, ByVal firstSpan_mm As Double, ByVal span1_m As Double, ByVal secondSpan_mm As Double, ByVal span2_m As Double, ByVal centres_mm As Double, ByVal centres_m As Double, ByVal windUpliftModificationFactorApplicable As Boolean, ByVal considerSleeves As Boolean, ByVal equalSpan As Boolean)
    Dim appliedSnowDriftAlongLoad_OnBayA As Double
    Dim appliedSnowDriftAlongLoad_OnBayB As Double

    _sectionCondition = SectionConditions.Passed


    'Check Capacities
    _ultimateCapacity_Downward_kNm2 = internalMultibeamSection.DoubleSpanContinuousInternal_UltimateCapacity_Downward_kNm2(span_mm, span_m, centres_mm, centres_m, _criticalDeadLoadFactor)
    If _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 > _ultimateCapacity_Downward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure

    If _unfactoredSnowDriftAlongLoad_kNm2 = 0 Then
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
    Else
      Dim purlinEndBayIndex As Integer = _startBayIndex + _numberOfBaySpans - 1

      If _bayIndex = _startBayIndex OrElse _bayIndex = _startBayIndex + 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(_startBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(_startBayIndex + 1).BaySize_mm
      ElseIf _bayIndex = purlinEndBayIndex OrElse _bayIndex = purlinEndBayIndex - 1 OrElse _bayIndex = purlinEndBayIndex - 2 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(purlinEndBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(purlinEndBayIndex - 1).BaySize_mm
      End If


      ' Drift is worked out with the downward capacity of the run's start purlin, so that purlin
      ' must already have been checked.
      externalMultibeamSection.CalculateAppliedCapacity_SnowDriftAlong_Continuous(False, StartPurlin.UltimateCapacity_Downward_kNm2, externalMultibeamSection, internalMultibeamSection, _unfactoredSnowDriftAlongLoad_kNm2, _snowDriftAlongLength_m, span_m, span_mm, appliedSnowDriftAlongLoad_OnBayA / 1000, appliedSnowDriftAlongLoad_OnBayB / 1000, centres_m, _baySlope_cos, _unfactoredDeadLoad_kNm2, _unfactoredServiceLoad_kNm2, 1.4, 1.4, 1.05, _spanX_AppliedCapacity_SnowDriftAlong_Ratio, _spanY_AppliedCapacity_SnowDriftAlong_Ratio)

      Select Case _spanType
        Case SpanTypes.DoubleSpan
          Select Case _bayIndex
            Case _startBayIndex, purlinEndBayIndex - 1
              'Do nothing
            Case _startBayIndex + 1, purlinEndBayIndex - 2
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case Else
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
          End Select
        Case SpanTypes.SingleSpan
          Select Case _bayIndex
            Case _startBayIndex, purlinEndBayIndex
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case _startBayIndex + 1, purlinEndBayIndex - 1
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case Else
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
          End Select
      End Select

      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > 1 OrElse _spanY_AppliedCapacity_SnowDriftAlong_Ratio > 1 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure
    End If

    _ultimateCapacity_Upward_kNm2 = internalMultibeamSection.DoubleSpanContinuousInternal_UltimateCapacity_Upward_kNm2(span_mm, span_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, _selectedNumberOfRestraints, considerSleeves)
    If _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 > _ultimateCapacity_Upward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardCapacityFailure

    Dim appliedLoad_kNm2 As Double
    'check deflections
    'Downward Deflection
    appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
    _deflection_Downward_mm = internalMultibeamSection.ContinuousInternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    If _unfactoredWindPressureLoad_kNm2 = 0 Then
      _deflection_UpwardWindPressure_mm = 0
    Else
      'Upward Deflection - Wind Pressure
      Dim pressureLoad1_kNm2, pressureLoad2_kNm2 As Double
      pressureLoad1_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos * 0.8) + (_unfactoredWindPressureLoad_kNm2 * 0.8)
      pressureLoad2_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
      appliedLoad_kNm2 = Math.Max(pressureLoad1_kNm2, pressureLoad2_kNm2)
      _deflection_UpwardWindPressure_mm = internalMultibeamSection.ContinuousInternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If
    If _unfactoredWindUpliftLoad_kNm2 = 0 Then
      _deflection_UpwardWindSuction_mm = 0
    Else
      'Upward Deflection - Wind Suction
      appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
      _deflection_UpwardWindSuction_mm = internalMultibeamSection.ContinuousInternal_UpwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If

    If _deflection_Downward_mm > span_mm / _deflectionLimit_Downward Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardDeflectionExceeded
    If _deflection_UpwardWindPressure_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindPressureDeflectionExceeded
    If _deflection_UpwardWindSuction_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindSuctionDeflectionExceeded

    If span_m < internalMultibeamSection.MinimumRecommendedSpan_m OrElse span_m > internalMultibeamSection.MaximumRecommendedSpan_m Then _sectionCondition = _sectionCondition Or SectionConditions.NotPracticalSpan

  End Sub

  ''' <summary>
  ''' External purlin of a heavy-end single-span run. The steps follow the double-span external
  ''' check, but the drift routine gets True as its first argument, the end zone is only the last
  ''' two bays, and ratios are kept by the single-span rule whatever the span type.
  ''' </summary>
  Private Sub UpdateSectionCapacityAndDeflection_SingleSpanContinuousExternal(ByVal externalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal internalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal span_mm As Double, ByVal span_m As Double, ByVal centres_mm As Double, ByVal centres_m As Double, ByVal windUpliftModificationFactorApplicable As Boolean, ByVal considerSleeves As Boolean)
    Dim appliedSnowDriftAlongLoad_OnBayA As Double
    Dim appliedSnowDriftAlongLoad_OnBayB As Double

    _sectionCondition = SectionConditions.Passed

    'Check Capacities
    _ultimateCapacity_Downward_kNm2 = externalMultibeamSection.SingleSpanContinuousExternal_UltimateCapacity_Downward_kNm2(span_mm, span_m, centres_mm, centres_m, _criticalDeadLoadFactor)
    If _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 > _ultimateCapacity_Downward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure

    If _unfactoredSnowDriftAlongLoad_kNm2 = 0 Then
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
    Else
      Dim purlinEndBayIndex As Integer = _startBayIndex + _numberOfBaySpans - 1

      If _bayIndex = _startBayIndex OrElse _bayIndex = _startBayIndex + 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(_startBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(_startBayIndex + 1).BaySize_mm
      ElseIf _bayIndex = purlinEndBayIndex OrElse _bayIndex = purlinEndBayIndex - 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(purlinEndBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(purlinEndBayIndex - 1).BaySize_mm
      End If

      externalMultibeamSection.CalculateAppliedCapacity_SnowDriftAlong_Continuous(True, _ultimateCapacity_Downward_kNm2, externalMultibeamSection, internalMultibeamSection, _unfactoredSnowDriftAlongLoad_kNm2, _snowDriftAlongLength_m, span_m, span_mm, appliedSnowDriftAlongLoad_OnBayA / 1000, appliedSnowDriftAlongLoad_OnBayB / 1000, centres_m, _baySlope_cos, _unfactoredDeadLoad_kNm2, _unfactoredServiceLoad_kNm2, 1.4, 1.4, 1.05, _spanX_AppliedCapacity_SnowDriftAlong_Ratio, _spanY_AppliedCapacity_SnowDriftAlong_Ratio)

      Select Case _bayIndex
        Case _startBayIndex, purlinEndBayIndex
          _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
        Case _startBayIndex + 1, purlinEndBayIndex - 1
          _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
        Case Else
          _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
          _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
      End Select

      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > 1 OrElse _spanY_AppliedCapacity_SnowDriftAlong_Ratio > 1 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure
    End If

    _ultimateCapacity_Upward_kNm2 = externalMultibeamSection.SingleSpanContinuousExternal_UltimateCapacity_Upward_kNm2(span_mm, span_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, _selectedNumberOfRestraints, considerSleeves)
    If _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 > _ultimateCapacity_Upward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardCapacityFailure

    Dim appliedLoad_kNm2 As Double
    'check deflections
    'Downward Deflection
    appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
    _deflection_Downward_mm = externalMultibeamSection.ContinuousExternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    If _unfactoredWindPressureLoad_kNm2 = 0 Then
      _deflection_UpwardWindPressure_mm = 0
    Else
      'Upward Deflection - Wind Pressure
      Dim pressureLoad1_kNm2, pressureLoad2_kNm2 As Double
      pressureLoad1_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos * 0.8) + (_unfactoredWindPressureLoad_kNm2 * 0.8)
      pressureLoad2_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
      appliedLoad_kNm2 = Math.Max(pressureLoad1_kNm2, pressureLoad2_kNm2)
      _deflection_UpwardWindPressure_mm = externalMultibeamSection.ContinuousExternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If
    If _unfactoredWindUpliftLoad_kNm2 = 0 Then
      _deflection_UpwardWindSuction_mm = 0
    Else
      'Upward Deflection - Wind Suction
      appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
      _deflection_UpwardWindSuction_mm = externalMultibeamSection.ContinuousExternal_UpwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If

    If _deflection_Downward_mm > span_mm / _deflectionLimit_Downward Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardDeflectionExceeded
    If _deflection_UpwardWindPressure_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindPressureDeflectionExceeded
    If _deflection_UpwardWindSuction_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindSuctionDeflectionExceeded

    If span_m < externalMultibeamSection.MinimumRecommendedSpan_m OrElse span_m > externalMultibeamSection.MaximumRecommendedSpan_m Then _sectionCondition = _sectionCondition Or SectionConditions.NotPracticalSpan

  End Sub
  ''' <summary>
  ''' Internal purlin of a heavy-end single-span run. It uses the internal section, and the run
  ''' start purlin's downward capacity for snow drift.
  ''' </summary>
  Private Sub UpdateSectionCapacityAndDeflection_SingleSpanContinuousInternal(ByVal externalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal internalMultibeamSection As Solrorel.Sections.MultibeamSection, ByVal span_mm As Double, ByVal span_m As Double, ByVal centres_mm As Double, ByVal centres_m As Double, ByVal windUpliftModificationFactorApplicable As Boolean, ByVal considerSleeves As Boolean)
    Dim appliedSnowDriftAlongLoad_OnBayA As Double
    Dim appliedSnowDriftAlongLoad_OnBayB As Double

    _sectionCondition = SectionConditions.Passed

    'Check Capacities
    _ultimateCapacity_Downward_kNm2 = internalMultibeamSection.SingleSpanContinuousInternal_UltimateCapacity_Downward_kNm2(span_mm, span_m, centres_mm, centres_m, _criticalDeadLoadFactor)
    If _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 > _ultimateCapacity_Downward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure

    If _unfactoredSnowDriftAlongLoad_kNm2 = 0 Then
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
    Else
      Dim purlinEndBayIndex As Integer = _startBayIndex + _numberOfBaySpans - 1

      If _bayIndex = _startBayIndex OrElse _bayIndex = _startBayIndex + 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(_startBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(_startBayIndex + 1).BaySize_mm
      ElseIf _bayIndex = purlinEndBayIndex OrElse _bayIndex = purlinEndBayIndex - 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(purlinEndBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(purlinEndBayIndex - 1).BaySize_mm
      End If

      externalMultibeamSection.CalculateAppliedCapacity_SnowDriftAlong_Continuous(True, StartPurlin.UltimateCapacity_Downward_kNm2, externalMultibeamSection, internalMultibeamSection, _unfactoredSnowDriftAlongLoad_kNm2, _snowDriftAlongLength_m, span_m, span_mm, appliedSnowDriftAlongLoad_OnBayA / 1000, appliedSnowDriftAlongLoad_OnBayB / 1000, centres_m, _baySlope_cos, _unfactoredDeadLoad_kNm2, _unfactoredServiceLoad_kNm2, 1.4, 1.4, 1.05, _spanX_AppliedCapacity_SnowDriftAlong_Ratio, _spanY_AppliedCapacity_SnowDriftAlong_Ratio)

      Select Case _bayIndex
        Case _startBayIndex, purlinEndBayIndex
          _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
        Case _startBayIndex + 1, purlinEndBayIndex - 1
          _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
        Case Else
          _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
          _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
      End Select

      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > 1 OrElse _spanY_AppliedCapacity_SnowDriftAlong_Ratio > 1 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure
    End If

    _ultimateCapacity_Upward_kNm2 = internalMultibeamSection.SingleSpanContinuousInternal_UltimateCapacity_Upward_kNm2(span_mm, span_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, _selectedNumberOfRestraints, considerSleeves)
    If _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 > _ultimateCapacity_Upward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardCapacityFailure

    Dim appliedLoad_kNm2 As Double
    'check deflections
    'Downward Deflection
    appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
    _deflection_Downward_mm = internalMultibeamSection.ContinuousInternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    If _unfactoredWindPressureLoad_kNm2 = 0 Then
      _deflection_UpwardWindPressure_mm = 0
    Else
      'Upward Deflection - Wind Pressure
      Dim pressureLoad1_kNm2, pressureLoad2_kNm2 As Double
      pressureLoad1_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos * 0.8) + (_unfactoredWindPressureLoad_kNm2 * 0.8)
      pressureLoad2_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
      appliedLoad_kNm2 = Math.Max(pressureLoad1_kNm2, pressureLoad2_kNm2)
      _deflection_UpwardWindPressure_mm = internalMultibeamSection.ContinuousInternal_DownwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If
    If _unfactoredWindUpliftLoad_kNm2 = 0 Then
      _deflection_UpwardWindSuction_mm = 0
    Else
      'Upward Deflection - Wind Suction
      appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
      _deflection_UpwardWindSuction_mm = internalMultibeamSection.ContinuousInternal_UpwardDeflection_mm(appliedLoad_kNm2, span_m, centres_m, externalMultibeamSection, internalMultibeamSection)
    End If

    If _deflection_Downward_mm > span_mm / _deflectionLimit_Downward Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardDeflectionExceeded
    If _deflection_UpwardWindPressure_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindPressureDeflectionExceeded
    If _deflection_UpwardWindSuction_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindSuctionDeflectionExceeded

    If span_m < internalMultibeamSection.MinimumRecommendedSpan_m OrElse span_m > internalMultibeamSection.MaximumRecommendedSpan_m Then _sectionCondition = _sectionCondition Or SectionConditions.NotPracticalSpan

  End Sub

  ''' <summary>
  ''' Check for the sleeved systems with one section. Capacities use the double-span routines, and
  ''' drift uses the double-span routine, which takes lengths in both metres and millimetres. Equal
  ''' spans take one deflection from the longest span; unequal spans take the worse of two calls
  ''' with the spans swapped. Wind pressure here adds the full service, superimposed and wind loads.
  ''' </summary>
  Private Sub UpdateSectionCapacityAndDeflection_DoubleSpan(ByVal multibeamSection As Solrorel.Sections.MultibeamSection, ByVal span_mm As Double, ByVal span_m As Double, ByVal firstSpan_mm As Double, ByVal span1_m As Double, ByVal secondSpan_mm As Double, ByVal span2_m As Double, ByVal centres_mm As Double, ByVal centres_m As Double, ByVal windUpliftModificationFactorApplicable As Boolean, ByVal considerSleeves As Boolean, ByVal equalSpan As Boolean)
    Dim appliedSnowDriftAlongLoad_OnBayA As Double
    Dim appliedSnowDriftAlongLoad_OnBayB As Double

    _sectionCondition = SectionConditions.Passed
    'Check Capacities
    _ultimateCapacity_Downward_kNm2 = multibeamSection.DoubleSpan_UltimateCapacity_Downward_kNm2(span_mm, span_m, centres_mm, centres_m, _criticalDeadLoadFactor)
    If _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 > _ultimateCapacity_Downward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure

    If _unfactoredSnowDriftAlongLoad_kNm2 = 0 Then
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
    Else
      Dim purlinEndBayIndex As Integer = _startBayIndex + _numberOfBaySpans - 1

      If _bayIndex = _startBayIndex OrElse _bayIndex = _startBayIndex + 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(_startBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(_startBayIndex + 1).BaySize_mm
      ElseIf _bayIndex = purlinEndBayIndex OrElse _bayIndex = purlinEndBayIndex - 1 OrElse _bayIndex = purlinEndBayIndex - 2 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(purlinEndBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(purlinEndBayIndex - 1).BaySize_mm
      End If

      multibeamSection.CalculateAppliedCapacity_SnowDriftAlong_DoubleSpan(_unfactoredSnowDriftAlongLoad_kNm2, _snowDriftAlongLength_m, _snowDriftAlongLength_m * 1000, span_m, span_mm, appliedSnowDriftAlongLoad_OnBayA / 1000, appliedSnowDriftAlongLoad_OnBayA, appliedSnowDriftAlongLoad_OnBayB / 1000, appliedSnowDriftAlongLoad_OnBayB, centres_m, _baySlope_cos, _unfactoredDeadLoad_kNm2, _unfactoredServiceLoad_kNm2, 1.4, 1.4, 1.05, _spanX_AppliedCapacity_SnowDriftAlong_Ratio, _spanY_AppliedCapacity_SnowDriftAlong_Ratio)

      Select Case _spanType
        Case SpanTypes.DoubleSpan
          Select Case _bayIndex
            Case _startBayIndex, purlinEndBayIndex - 1
              'Do nothing
            Case _startBayIndex + 1, purlinEndBayIndex - 2
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case Else
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
          End Select
        Case SpanTypes.SingleSpan
          Select Case _bayIndex
            Case _startBayIndex, purlinEndBayIndex
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case _startBayIndex + 1, purlinEndBayIndex - 1
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
            Case Else
              _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
              _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
          End Select

      End Select
      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > 1 OrElse _spanY_AppliedCapacity_SnowDriftAlong_Ratio > 1 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure
    End If

    _ultimateCapacity_Upward_kNm2 = multibeamSection.DoubleSpan_UltimateCapacity_Upward_kNm2(span_mm, span_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, _selectedNumberOfRestraints, considerSleeves)
    If _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 > _ultimateCapacity_Upward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardCapacityFailure

    'check deflections
    'Downward Deflection
    Dim appliedLoad_kNm2 As Double
    If equalSpan Then
      appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
      ' Throughout these routines, the last argument is True for the downward and wind pressure
      ' cases and False for suction.
      _deflection_Downward_mm = multibeamSection.DoubleSpanEqual_Deflection_mm(appliedLoad_kNm2, span_m, centres_m, True)
      If _unfactoredWindPressureLoad_kNm2 = 0 Then
        _deflection_UpwardWindPressure_mm = 0
      Else
        'Upward Deflection - Wind Pressure
        appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
        _deflection_UpwardWindPressure_mm = multibeamSection.DoubleSpanEqual_Deflection_mm(appliedLoad_kNm2, span_m, centres_m, True)
      End If

      'Upward Deflection - Wind Suction
      If _unfactoredWindUpliftLoad_kNm2 = 0 Then
        _deflection_UpwardWindSuction_mm = 0
      Else
        appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
        _deflection_UpwardWindSuction_mm = multibeamSection.DoubleSpanEqual_Deflection_mm(appliedLoad_kNm2, span_m, centres_m, False)
      End If

    Else
      Dim deflection1_mm, deflection2_mm As Double

      appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
      ' The two calls swap which span comes first, and the larger result governs.
      deflection1_mm = multibeamSection.DoubleSpanUnequal_Deflection_mm(appliedLoad_kNm2, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, True)
      deflection2_mm = multibeamSection.DoubleSpanUnequal_Deflection_mm(appliedLoad_kNm2, secondSpan_mm, span2_m, firstSpan_mm, span1_m, centres_mm, centres_m, True)
      _deflection_Downward_mm = Math.Max(deflection1_mm, deflection2_mm)

      If _unfactoredWindPressureLoad_kNm2 = 0 Then
        _deflection_UpwardWindPressure_mm = 0
      Else
        'Upward Deflection - Wind Pressure
        appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
        deflection1_mm = multibeamSection.DoubleSpanUnequal_Deflection_mm(appliedLoad_kNm2, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, True)
        deflection2_mm = multibeamSection.DoubleSpanUnequal_Deflection_mm(appliedLoad_kNm2, secondSpan_mm, span2_m, firstSpan_mm, span1_m, centres_mm, centres_m, True)
        _deflection_UpwardWindPressure_mm = Math.Max(deflection1_mm, deflection2_mm)
      End If

      If _unfactoredWindUpliftLoad_kNm2 = 0 Then
        _deflection_UpwardWindSuction_mm = 0
      Else
        'Upward Deflection - Wind Suction
        appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
        deflection1_mm = multibeamSection.DoubleSpanUnequal_Deflection_mm(appliedLoad_kNm2, firstSpan_mm, span1_m, secondSpan_mm, span2_m, centres_mm, centres_m, False)
        deflection2_mm = multibeamSection.DoubleSpanUnequal_Deflection_mm(appliedLoad_kNm2, secondSpan_mm, span2_m, firstSpan_mm, span1_m, centres_mm, centres_m, False)
        _deflection_UpwardWindSuction_mm = Math.Max(deflection1_mm, deflection2_mm)
      End If

    End If


    If _deflection_Downward_mm > span_mm / _deflectionLimit_Downward Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardDeflectionExceeded
    If _deflection_UpwardWindPressure_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindPressureDeflectionExceeded
    If _deflection_UpwardWindSuction_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindSuctionDeflectionExceeded

    If span_m < multibeamSection.MinimumRecommendedSpan_m OrElse span_m > multibeamSection.MaximumRecommendedSpan_m Then _sectionCondition = _sectionCondition Or SectionConditions.NotPracticalSpan

  End Sub

  ''' <summary>
  ''' Check for single-span lengths with one section, using the single-span capacity, drift and
  ''' deflection routines with the same limits and span range as the other checks.
  ''' </summary>
  Private Sub UpdateSectionCapacityAndDeflection_SingleSpan(ByVal multibeamSection As Solrorel.Sections.MultibeamSection, ByVal span_mm As Double, ByVal span_m As Double, ByVal centres_mm As Double, ByVal centres_m As Double, ByVal windUpliftModificationFactorApplicable As Boolean, ByVal considerSleeves As Boolean)
    Dim appliedSnowDriftAlongLoad_OnBayA As Double
    Dim appliedSnowDriftAlongLoad_OnBayB As Double

    _sectionCondition = SectionConditions.Passed
    'Check Capacities
    _ultimateCapacity_Downward_kNm2 = multibeamSection.SingleSpan_UltimateCapacity_Downward_kNm2(span_mm, span_m, centres_mm, centres_m, _criticalDeadLoadFactor)
    If _worstCaseAppliedLoadCombination_Factored_Downward_kNm2 > _ultimateCapacity_Downward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure


    If _unfactoredSnowDriftAlongLoad_kNm2 = 0 Then
      _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
      _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
    Else
      Dim purlinEndBayIndex As Integer = _startBayIndex + _numberOfBaySpans - 1

      If _bayIndex = _startBayIndex OrElse _bayIndex = _startBayIndex + 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(_startBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(_startBayIndex + 1).BaySize_mm
      ElseIf _bayIndex = purlinEndBayIndex OrElse _bayIndex = purlinEndBayIndex - 1 Then
        appliedSnowDriftAlongLoad_OnBayA = _parentBays(purlinEndBayIndex).BaySize_mm
        appliedSnowDriftAlongLoad_OnBayB = _parentBays(purlinEndBayIndex - 1).BaySize_mm
      End If
      multibeamSection.CalculateAppliedCapacity_SnowDriftAlong_SingleSpan(_unfactoredSnowDriftAlongLoad_kNm2, _snowDriftAlongLength_m, span_mm, appliedSnowDriftAlongLoad_OnBayA / 1000, appliedSnowDriftAlongLoad_OnBayB / 1000, centres_m, _baySlope_cos, _unfactoredDeadLoad_kNm2, _unfactoredServiceLoad_kNm2, 1.4, 1.4, 1.05, _spanX_AppliedCapacity_SnowDriftAlong_Ratio, _spanY_AppliedCapacity_SnowDriftAlong_Ratio)

      Select Case _bayIndex
        Case _startBayIndex, purlinEndBayIndex
          _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
        Case _startBayIndex + 1, purlinEndBayIndex - 1
          _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
        Case Else
          _spanX_AppliedCapacity_SnowDriftAlong_Ratio = 0
          _spanY_AppliedCapacity_SnowDriftAlong_Ratio = 0
      End Select

      If _spanX_AppliedCapacity_SnowDriftAlong_Ratio > 1 OrElse _spanY_AppliedCapacity_SnowDriftAlong_Ratio > 1 Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardCapacityFailure
    End If

    _ultimateCapacity_Upward_kNm2 = multibeamSection.SingleSpan_UltimateCapacity_Upward_kNm2(span_mm, span_m, centres_mm, centres_m, windUpliftModificationFactorApplicable, _selectedNumberOfRestraints, considerSleeves)
    If _worstCaseAppliedLoadCombination_Factored_Upward_kNm2 > _ultimateCapacity_Upward_kNm2 Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardCapacityFailure

    'check deflections
    'Downward Deflection
    Dim appliedLoad_kNm2 As Double
    appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos)
    _deflection_Downward_mm = multibeamSection.SingleSpan_Deflection_mm(appliedLoad_kNm2, span_m, centres_m, True)

    If _unfactoredWindPressureLoad_kNm2 = 0 Then
      _deflection_UpwardWindPressure_mm = 0
    Else
      'Upward Deflection - Wind Pressure
      appliedLoad_kNm2 = _unfactoredDeadLoad_kNm2 + (_unfactoredServiceLoad_kNm2 * _baySlope_cos) + (_unfactoredSuperimposedLoad_kNm2 * _baySlope_cos) + _unfactoredWindPressureLoad_kNm2
      _deflection_UpwardWindPressure_mm = multibeamSection.SingleSpan_Deflection_mm(appliedLoad_kNm2, span_m, centres_m, True)
    End If

    If _unfactoredWindUpliftLoad_kNm2 = 0 Then
      _deflection_UpwardWindSuction_mm = 0
    Else
      'Upward Deflection - Wind Suction
      appliedLoad_kNm2 = _unfactoredWindUpliftLoad_kNm2 - _unfactoredDeadLoad_kNm2
      _deflection_UpwardWindSuction_mm = multibeamSection.SingleSpan_Deflection_mm(appliedLoad_kNm2, span_m, centres_m, False)
    End If

    If _deflection_Downward_mm > span_mm / _deflectionLimit_Downward Then _sectionCondition = _sectionCondition Or SectionConditions.DownwardDeflectionExceeded
    If _deflection_UpwardWindPressure_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindPressureDeflectionExceeded
    If _deflection_UpwardWindSuction_mm > span_mm / _deflectionLimit_Upward Then _sectionCondition = _sectionCondition Or SectionConditions.UpwardWindSuctionDeflectionExceeded

    If span_m < multibeamSection.MinimumRecommendedSpan_m OrElse span_m > multibeamSection.MaximumRecommendedSpan_m Then _sectionCondition = _sectionCondition Or SectionConditions.NotPracticalSpan

  End Sub

  Public Sub UpdateRestraints()

  End Sub
  ''' <summary>
  ''' Places the purlin again at its current start Y, e.g. after the supports move. The coordinates
  ''' stay as they were when a support is missing.
  ''' </summary>
  Public Function UpdatePositionAlong() As Boolean
    Return PositionFromY(_startCoordinates_mm.Y)
  End Function
  ''' <summary>
  ''' Across counterpart, using the current start X.
  ''' </summary>
  Public Function UpdatePositionAcross() As Boolean
    Return PositionFromX(_startCoordinates_mm.X)
  End Function
  ''' <summary>
  ''' The second bay of a double span is the next bay, clamped to the last one: with bays 0 to 3 and
  ''' span 1 in bay 3, it is bay 3 again. A single span uses its own bay.
  ''' </summary>
  Private Function GetSpan2Bay() As Bay
    Select Case _spanType
      Case SpanTypes.DoubleSpan
        Dim lastIndex As Integer = _parentBays.Count - 1
        Dim span2BayIndex As Integer = _span1Bay.Index()
        span2BayIndex += 1
        If span2BayIndex > lastIndex Then span2BayIndex = lastIndex
        Return _parentBays.Item(span2BayIndex)
      Case SpanTypes.SingleSpan
        Return _span1Bay
    End Select
    Return Nothing
  End Function


End Class
