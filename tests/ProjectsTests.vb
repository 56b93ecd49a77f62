Imports System.IO
Imports System.Linq
Imports BreComponents
Imports TallaTra.Solrorel.Toolkit5.Projects

' The tests share the program's singletons (BreApps, the catalogue, Project.SharedInstance), so
' no two run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProjectsTests

  ''' <summary>
  ''' Behind the licence check: a project made as the program makes one (geometry, bays, a purlin
  ''' run, site, wind chain, default factors and combinations, sections selected), saved and read
  ''' back, writes the same file again, and the project open before it is left as it was.
  ''' </summary>
  <Theory>
  <InlineData(BuildingDimensions.RoofTypes.DuoPitched, 3)>
  <InlineData(BuildingDimensions.RoofTypes.Hipped, 2)>
  Public Sub SavedProjectLoadsBackTheSame(roofType As BuildingDimensions.RoofTypes, frames As Integer)
    ' The licence is registered and the catalogue imported before any Project is made, and the new
    ' project becomes Project.SharedInstance before its dimensions are set, in the same order
    ' Designed uses.
    StandInLicence.Register()
    Catalogue.EnsureImported()
    Dim p As New Project()
    Project.SharedInstance = p
    p.GeneralLoads.UnfactoredDeadLoad_kNm2 = 0.25
    With p.BuildingDimensions
      .RoofType = roofType
      .NumberOfFrames = frames
      .LengthOfFaces1And3_mm = 30000
      ' Faces 2 and 4 take 15 m per frame, so the three-frame case gives 45000 mm and the
      ' two-frame hipped case gives 30000 mm.
      .LengthOfFaces2And4_mm = 15000 * frames
      .ApexHeight_mm = 8000
      .Face1RoofPitch_degrees = 10
      .Face3RoofPitch_degrees = 10
      .HippedRoofPitch_degrees = 15
      .RoofDiagonalDimension_a_mm = 36000
      ' The Update calls run only after the dimensions they read are set, in this order: frames,
      ' bays along, bays across (here for a hipped roof only), general bays, then supports.
      .UpdateFrames()
      .BuildingBays.NumberOfBaysAlongTheBuilding = 5
      .BuildingBays.UpdateBaysAlongTheBuilding()
      If roofType = BuildingDimensions.RoofTypes.Hipped Then
        .BuildingBays.NumberOfBaysAcrossTheBuilding = 3
        .BuildingBays.UpdateBaysAcrossTheBuilding()
      End If
      .UpdateAndDuplicateGeneralBays()
      .UpdateBaySupports()
      Dim bays As Bays = .BuildingBays.AlongTheBuildingBays
      ' The run starts in the first bay's purlins and is double span sleeved over 5 spans, left
      ' hand, 1500 mm from the eaves measured on the slope. The assertion shows that AddPurlinRun
      ' returned a run rather than Nothing.
      Assert.NotNull(bays.AddPurlinRun(bays(0).BayPurlins, BayPurlin.SystemTypes.DoubleSpanSleeved, 5, BayPurlin.SpanTypes.DoubleSpan, BayPurlin.BayPositions.LeftHand, BayPurlin.DistanceFromTypes.EavesToApexOnSlope, 1500, False, 0, 180, 150, False))
    End With
    p.Site.GridReference = "SU 123 456"
    p.Site.SiteAltitude_m = 120
    p.Site.BasicWindSpeed_Vb_ms = 23
    ' The defaults come first. The wind chain is then calculated in the order each step feeds the
    ' next: dynamic pressures, external and internal coefficients, and the overall applied loads.
    ' Purlins are updated last, once those loads exist.
    p.LoadFactors.SetDefaults()
    p.LoadCombinations.SetDefaults()
    p.DynamicPressures.Calculate()
    p.ExternalPressureCoefficients.Calculate()
    p.InternalPressureCoefficients.Calculate()
    p.OverallAppliedWindLoads.Calculate()
    p.UpdateBayPurlins(True)

    ' A fresh GUID name in the temp folder keeps runs from colliding. The Finally block deletes
    ' the file even when an assertion fails.
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    Try
      p.Save(file)
      ' An empty project is made shared before Load. This lets the test show that Load neither
      ' fills it (it still has no roof wind directions) nor leaves it shared, because the loaded
      ' project replaces it.
      Dim open As New Project()
      Project.SharedInstance = open
      Dim loaded As Project = Project.Load(file)
      Assert.Equal(0, open.DynamicPressures.RoofDynamicPressureWindDirections.Count)
      Assert.Same(loaded, Project.SharedInstance)
      Assert.Equal(frames, loaded.BuildingDimensions.BuildingDimensionsFrames.Count)
      ' Five is the number of combinations SetDefaults creates, and the loaded file must keep all
      ' of them.
      Assert.Equal(5, loaded.LoadCombinations.Count)
      ' The original and the loaded project are serialised the same way, so any value that Save or
      ' Load drops or alters shows up as a text difference.
      Assert.Equal(Written(p), Written(loaded))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  ''' <summary>
  ''' A hipped frame that starts away from Y 0 continues its jack rafters past the hip as the first frame does.
  ''' </summary>
  <Fact>
  Public Sub HippedFrameAwayFromTheOriginGetsTheFirstFramesJackRafters()
    Dim p As Project = Designed(BuildingDimensions.RoofTypes.Hipped, 2, 5)
    ' jacks(f) gives, for each across-the-building bay of frame f, how many of its supports are
    ' jack rafters. Comparing the arrays checks frame 1, which starts 15 m from Y 0, bay by bay
    ' against frame 0.
    Dim jacks As Func(Of Integer, Integer()) = Function(f) p.BuildingDimensions.BuildingDimensionsFrames(f).BuildingBays.AcrossTheBuildingBays.Cast(Of Bay)() _
      .Select(Function(b) b.BaySupports.Cast(Of BaySupport)().Count(Function(s) s.SupportType = BaySupport.SupportTypes.JackRafter)).ToArray()
    Assert.Equal(jacks(0), jacks(1))
  End Sub

  <Theory>
  <InlineData(BayPurlin.DistanceFromTypes.SupportStartOnSlope)>
  <InlineData(BayPurlin.DistanceFromTypes.EavesToApexOnPlan)>
  Public Sub PurlinRunPlacedFromAnyReferenceKeepsItsDistance(fromType As BayPurlin.DistanceFromTypes)
    ' The building is one duo-pitched frame, 3 bays of 6 m, with a single-span-lengths run over 3
    ' spans set 1500 mm from the chosen reference. The distance must read back as 1500 to 3
    ' decimal places.
    Dim run As BayPurlin = AddRun(Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 3), BayPurlin.SystemTypes.SingleSpanLengths, 3, fromType)
    Assert.Equal(1500, run.DistanceFrom_mm, 3)
  End Sub

  <Fact>
  Public Sub PurlinRunSetToTheRightHandSideMovesThere()
    Dim run As BayPurlin = AddRun(Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 3), BayPurlin.SystemTypes.SingleSpanLengths, 3, BayPurlin.DistanceFromTypes.EavesToApexOnSlope)
    ' Moving the run to the right-hand side must change its position but not its 1500 mm distance.
    run.BayPosition = BayPurlin.BayPositions.RightHand
    Assert.Equal(BayPurlin.BayPositions.RightHand, run.BayPosition)
    Assert.Equal(1500, run.DistanceFrom_mm, 3)
  End Sub

  <Theory>
  <InlineData(BayPurlin.SystemTypes.DoubleSpanSleeved)>
  <InlineData(BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths)>
  Public Sub PurlinOfASingleBayBuildingGetsAndRechecksASection(systemType As BayPurlin.SystemTypes)
    ' The building has one bay and the run has one span. A section is selected automatically
    ' first, and the test then checks that a section set by name is accepted on top of it.
    Dim run As BayPurlin = AddRun(Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 1), systemType, 1, BayPurlin.DistanceFromTypes.EavesToApexOnSlope)
    run.SelectSection()
    run.SelectedSectionName = "M235065160"
    Assert.Equal("M235065160", run.SelectedSectionName)
  End Sub

  ''' <summary>
  ''' The far purlin of a heavy-end run of two single spans is external too, and finds itself as its partner.
  ''' </summary>
  <Fact>
  Public Sub HeavyEndPurlinAtTheFarEndKeepsTheSectionItIsGiven()
    Dim p As Project = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 2)
    AddRun(p, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths, 2, BayPurlin.DistanceFromTypes.EavesToApexOnSlope)
    ' With two bays, the far end of the run is the first purlin of the second bay.
    Dim farEnd As BayPurlin = p.BuildingDimensions.BuildingBays.AlongTheBuildingBays(1).BayPurlins(0)
    farEnd.SelectedSectionName = "M235065160"
    Assert.Equal("M235065160", farEnd.SelectedSectionName)
  End Sub

  <Fact>
  Public Sub EnclosedBuildingCaseReadsBackUnderADecimalComma()
    Dim frame As InternalPressureCoefficientFrame = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 1).InternalPressureCoefficients.InternalPressureCoefficientFrames(0)
    Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Try
      ' de-DE writes decimals with a comma. The flag must still read back True under that culture,
      ' and the thread's culture is restored in Finally so that later tests see the original.
      Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
      frame.EnclosedBuilding_WindNormalToPermeableFace = True
      Assert.True(frame.EnclosedBuilding_WindNormalToPermeableFace)
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
    End Try
  End Sub

  <Fact>
  Public Sub GridNewRowGetsTheNewCombinationAndFactor()
    Dim combinations As LoadCombinations = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 1).LoadCombinations
    ' AddNew is called through IBindingList the way a grid adds a row. After the five default
    ' combinations, the new one must land at index 5.
    Dim combination As Object = CType(combinations, System.ComponentModel.IBindingList).AddNew()
    Assert.Same(combinations(5), combination)
    ' The factor added through the new combination's own list must be the first entry in that
    ' list.
    Dim factor As Object = CType(combinations(5).LoadCombinationFactors, System.ComponentModel.IBindingList).AddNew()
    Assert.Same(combinations(5).LoadCombinationFactors(0), factor)
  End Sub

  <Fact>
  Public Sub CancelWithNoEditOpenLeavesTheFactorAsEdited()
    Dim factor As LoadCombinationFactor = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 1).LoadCombinations(0).LoadCombinationFactors(0)
    ' EndEdit commits the change to Subtraction, so a later CancelEdit with no edit open must
    ' leave it in place.
    factor.BeginEdit()
    factor.Operator = LoadCombinationFactor.Operators.Subtraction
    factor.EndEdit()
    factor.CancelEdit()
    Assert.Equal(LoadCombinationFactor.Operators.Subtraction, factor.Operator)
  End Sub

  <Fact>
  Public Sub CancelledEditOfADefaultFactorKeepsItsRow()
    Dim factors As LoadCombinationFactors = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 1).LoadCombinations(0).LoadCombinationFactors
    Dim count As Integer = factors.Count
    ' Cancelling an edit that made no change must not remove an existing default factor.
    factors(0).BeginEdit()
    factors(0).CancelEdit()
    Assert.Equal(count, factors.Count)
  End Sub

  ''' <summary>
  ''' Face 1 of an 18 m long frame loses zone B (18 m less b) once a 10 m apex makes b the whole 18 m.
  ''' </summary>
  <Fact>
  Public Sub RecalculatedZoneWithNoSizeLeftIsRemoved()
    Dim p As Project = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 3)
    ' The zones collection is taken before the recalculation. The later lookup therefore shows
    ' that this same collection lost zone B. With 3 bays of 6 m the frame is 18 m long.
    Dim zones As ExternalPressureCoefficientZones = p.ExternalPressureCoefficients.RoofExternalPressureCoefficientFrames(0).ExternalPressureCoefficientFaces(0).ExternalPressureCoefficientZones
    Assert.NotNull(zones("B"))
    p.BuildingDimensions.BuildingDimensionsFrames(0).ApexHeight_mm = 10000
    p.ExternalPressureCoefficients.Calculate()
    Assert.Null(zones("B"))
  End Sub

  <Fact>
  Public Sub CopiedProjectTakesTheTitleButNotTheSourcesSections()
    Dim source As Project = Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 1)
    source.Title = "Shed"
    Dim copy As New Project()
    ' CopyTo must carry the title across but give the copy its own Site, with the source's Site
    ' still pointing back at the source.
    source.CopyTo(copy)
    Assert.Equal("Shed", copy.Title)
    Assert.NotSame(source.Site, copy.Site)
    Assert.Same(source, source.Site.Parent)
  End Sub

  ''' <summary>
  ''' Along the building a drift's length runs on X and its width on Y, in its plan polygon and in
  ''' its position text alike.
  ''' </summary>
  <Fact>
  Public Sub DriftAlongTheBuildingReportsTheCornersOfItsPolygon()
    ' Designed installs its project as Project.SharedInstance, and the drift is attached to that
    ' project's snow load cases.
    Designed(BuildingDimensions.RoofTypes.DuoPitched, 1, 3)
    Dim drift As New SnowLoadCase(Project.SharedInstance.SnowLoadCases)
    drift.DriftScenario = SnowLoadCase.DriftScenarios.SignificantObstructionOnFlatRoof
    drift.DriftType = SnowLoadCase.DriftTypes.DriftAlongBuilding
    drift.HorizontalDimension_b1_mm = 10000
    drift.HorizontalDimension_b2_mm = 10000
    drift.ObstructionVerticalHeights_ho1_mm = 1200
    drift.ObstructionVerticalHeights_ho2_mm = 1200
    drift.Drift1_Origin_mm = New TallaTra.Drawing.Point3D(100, 200, 0)
    drift.Drift2_Origin_mm = New TallaTra.Drawing.Point3D(300, 400, 0)
    ' The corners go origin, then origin plus width on Y, then plus length on X, then back to the
    ' origin's Y. Drift 1, at origin (100, 200), starts at (100, 200) and ends at (100 + length,
    ' 200).
    Dim corners As String = "({0}, {1}), ({0}, {2}), ({3}, {2}), ({3}, {1})"
    Assert.Equal(String.Format(corners, 100, 200, 200 + drift.DriftWidth_Ws1_mm, 100 + drift.DriftLength_Ls1_mm), drift.FormattedDrift1_Position_mm)
    Assert.Equal(String.Format(corners, 300, 400, 400 + drift.DriftWidth_Ws2_mm, 300 + drift.DriftLength_Ls2_mm), drift.FormattedDrift2_Position_mm)
  End Sub

  ''' <summary>
  ''' A building of 6 m bays, 15 m wide a frame, three across a hipped one, calculated as the program calculates it.
  ''' </summary>
  Private Shared Function Designed(roofType As BuildingDimensions.RoofTypes, frames As Integer, bays As Integer) As Project
    StandInLicence.Register()
    Catalogue.EnsureImported()
    Dim p As New Project()
    Project.SharedInstance = p
    With p.BuildingDimensions
      .RoofType = roofType
      .NumberOfFrames = frames
      ' Each bay is 6 m, so three bays give faces 1 and 3 a length of 18000 mm. The 7320 mm apex
      ' sits 1320 mm above the 6000 mm wall.
      .LengthOfFaces1And3_mm = 6000 * bays
      .LengthOfFaces2And4_mm = 15000 * frames
      .WallHeight_mm = 6000
      .ApexHeight_mm = 7320
      .Face1RoofPitch_degrees = 10
      .Face3RoofPitch_degrees = 10
      .HippedRoofPitch_degrees = 10
      .UpdateFrames()
      .BuildingBays.NumberOfBaysAlongTheBuilding = bays
      .BuildingBays.UpdateBaysAlongTheBuilding()
      ' A roof that is not hipped gets zero bays across, but the across update still runs so that
      ' both bay sets are rebuilt before the general bays are duplicated.
      .BuildingBays.NumberOfBaysAcrossTheBuilding = If(roofType = BuildingDimensions.RoofTypes.Hipped, 3, 0)
      .BuildingBays.UpdateBaysAcrossTheBuilding()
      .UpdateAndDuplicateGeneralBays()
      .UpdateBaySupports()
    End With
    p.Site.BasicWindSpeed_Vb_ms = 23
    p.LoadFactors.SetDefaults()
    p.LoadCombinations.SetDefaults()
    p.DynamicPressures.Calculate()
    p.ExternalPressureCoefficients.Calculate()
    p.InternalPressureCoefficients.Calculate()
    p.OverallAppliedWindLoads.Calculate()
    Return p
  End Function

  Private Shared Function AddRun(p As Project, systemType As BayPurlin.SystemTypes, spans As Integer, fromType As BayPurlin.DistanceFromTypes) As BayPurlin
    Dim bays As Bays = p.BuildingDimensions.BuildingBays.AlongTheBuildingBays
    ' Every run made here is single span type, left hand and 1500 mm from the given reference,
    ' over the first bay's purlins.
    Return bays.AddPurlinRun(bays(0).BayPurlins, systemType, spans, BayPurlin.SpanTypes.SingleSpan, BayPurlin.BayPositions.LeftHand, fromType, 1500, False, 0, 180, 150, False)
  End Function

  ''' <summary>
  ''' The project is serialised to an in-memory string with XmlSerializer so that two projects can
  ''' be compared as text.
  ''' </summary>
  Private Shared Function Written(p As Project) As String
    Dim text As New StringWriter()
    Dim xs As New Xml.Serialization.XmlSerializer(GetType(Project))
    xs.Serialize(text, p)
    Return text.ToString()
  End Function

  <Fact>
  Public Sub RecentProjectsKeepOneEntryPerPathMostRecentFirst()
    Dim recent As New Projects()
    ' a.xml is added twice. The expected order a, c, b shows that re-adding a path moves its
    ' single entry to the front, and that this survives Save and Load.
    For Each projectPath As String In New String() {"a.xml", "b.xml", "c.xml", "a.xml"}
      Dim header As New ProjectHeader()
      header.ProjectPath = projectPath
      recent.Add(header)
    Next
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    Try
      recent.Save(file)
      Dim loaded As New Projects()
      loaded.Load(file)
      Dim paths As New List(Of String)
      For i As Integer = 0 To loaded.Count - 1
        paths.Add(loaded.ProjectPath(i))
      Next
      Assert.Equal(New String() {"a.xml", "c.xml", "b.xml"}, paths)
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub SecondObstructionDriftUnderOneMetreIsScaledBySiteSnowLoad()
    StandInLicence.Register()
    Dim p As New Project()
    Project.SharedInstance = p
    ' Only the site's altitude and basic snow load are set, with no catalogue or geometry. A
    ' second obstruction of 800 mm must then give a shape coefficient of 3.2 to 9 decimal places.
    p.Site.SiteAltitude_m = 100
    p.Site.BasicSnowLoad_Sb_kNm2 = 0.5
    Dim drift As New SnowLoadCase(p.SnowLoadCases)
    drift.DriftScenario = SnowLoadCase.DriftScenarios.SignificantObstructionOnFlatRoof
    drift.ObstructionVerticalHeights_ho2_mm = 800
    Assert.Equal(3.2, drift.ShapeCoefficient_u2, 9)
  End Sub

  <Fact>
  Public Sub PurlinSystemTypesOfferedInTheDropDownShowAsLabels()
    Dim converter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(BayPurlin.SystemTypes))
    ' Each value offered in the drop-down must convert to its label text and back to the same enum
    ' value.
    For Each systemType As Object In converter.GetStandardValues()
      Assert.Equal(systemType, converter.ConvertFromString(converter.ConvertToString(systemType)))
    Next
  End Sub

  <Fact>
  Public Sub CancelledEditKeepsALoadFactorButDropsANewRow()
    Dim factors As New LoadFactors()
    ' SetDefaults yields 14 factors: the added one lands at index 14, and the count returns to 14
    ' once it is cancelled.
    factors.SetDefaults()
    CType(factors(1), System.ComponentModel.IEditableObject).BeginEdit()
    CType(factors(1), System.ComponentModel.IEditableObject).CancelEdit()
    Dim added As LoadFactor = CType(factors.AddNew(), LoadFactor)
    Assert.Same(factors(14), added)
    ' Cancelling the edit of a row just made by AddNew removes it, while the earlier cancel on
    ' factor 1 left that existing factor in the list.
    CType(added, System.ComponentModel.IEditableObject).CancelEdit()
    Assert.Equal(14, factors.Count)
  End Sub

End Class
