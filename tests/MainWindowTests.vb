Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports BreComponents
Imports TallaTra.Solrorel.Toolkit5
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Solrorel.Toolkit5.UserControls.DesignView
Imports TallaTra.Windows.Forms

''' <summary>
''' The main window's commands behind the licence check, with the recent-projects list kept in a
''' settings folder of the tests' own.
''' </summary>
Public Class MainWindowTests

  ''' <summary>
  ''' XDG_CONFIG_HOME points here, so the recent-projects and recent-transfers lists are read back
  ''' from under this folder.
  ''' </summary>
  Private Shared ReadOnly SettingsFolder As String = Path.Combine(Path.GetTempPath(), "MainWindowTests")

  Friend Shared Function OpenWindow() As MainWindow
    StandInLicence.Register()
    Catalogue.EnsureImported()
    ' Set before New MainWindow, so the window's settings resolve under SettingsFolder.
    Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", SettingsFolder)
    Dim window As New MainWindow()
    window.Show()
    Return window
  End Function

  ''' <summary>
  ''' A 30 x 10 m duo-pitched building in 5 bays on a site of Vb 22 m/s, entered as the property
  ''' view enters it, then calculated, and two purlin runs over all five bays added.
  ''' </summary>
  Friend Shared Function DesignedWindow() As MainWindow
    Dim window As MainWindow = OpenWindow()
    window.NewProject()
    With window.CurrentProject
      .JobNumber = "J-101"
      .GeneralLoads.UnfactoredDeadLoad_kNm2 = 0.25
      .GeneralLoads.UnfactoredSuperimposedLoad_kNm2 = 0.6
      .BuildingDimensions.RoofType = BuildingDimensions.RoofTypes.DuoPitched
      .BuildingDimensions.LengthOfFaces1And3_mm = 30000
      .BuildingDimensions.LengthOfFaces2And4_mm = 10000
      .BuildingDimensions.WallHeight_mm = 6000
      .BuildingDimensions.ApexHeight_mm = 6900
      .BuildingDimensions.Face1RoofPitch_degrees = 10
      .BuildingDimensions.Face3RoofPitch_degrees = 10
      .BuildingDimensions.RoofDiagonalDimension_a_mm = 36000
      .BuildingDimensions.BuildingBays.NumberOfBaysAlongTheBuilding = 5
      .Site.SiteAltitude_m = 100
      .Site.BasicWindSpeed_Vb_ms = 22
    End With
    ' Calculation runs on the inputs set above; the runs are added after it, and the tests then
    ' find a designed section on each purlin.
    window.Calculate(False)
    window.AddPurlinRun(New PurlinRun With {.NumberOfBaySpans = 5, .Distance_mm = 1200})
    ' The second run is 2500 mm further up the slope: at 10 degrees, about 2500 × cos 10° ≈ 2462
    ' mm across and 2500 × sin 10° ≈ 434 mm up.
    window.AddPurlinRun(New PurlinRun With {.NumberOfBaySpans = 5, .Distance_mm = 3700})
    Return window
  End Function

  ''' <summary>
  ''' Collects the purlins bay by bay, in bay order, with the function name as the result; tests
  ''' compare this order with the plan's drawn purlins and the report's rows.
  ''' </summary>
  Friend Shared Function Purlins(ByVal p As Project) As List(Of BayPurlin)
    Purlins = New List(Of BayPurlin)
    For Each bay As Bay In p.BuildingDimensions.BuildingBays.AlongTheBuildingBays
      Purlins.AddRange(bay.BayPurlins.Cast(Of BayPurlin))
    Next
  End Function

  <Fact>
  Public Sub NewProjectIsSharedWithDefaultsAndListedInTheTree()
    Using window As MainWindow = OpenWindow()
      window.NewProject()
      ' The window's current project is the shared instance itself.
      Assert.Same(Project.SharedInstance, window.CurrentProject)
      Assert.Equal(1, window.CurrentProject.BuildingDimensions.BuildingDimensionsFrames.Count)
      Assert.Equal(14, window.CurrentProject.LoadFactors.Count)
      Assert.Equal(5, window.CurrentProject.LoadCombinations.Count)
      Dim tree As TreeView = window.Controls.OfType(Of TreeView).Single()
      Assert.Equal(New String() {"Project Details", "Building Dimensions", "Site", "Dynamic Pressures", "External Pressure Coefficients", _
        "Internal Pressure Coefficients", "Overall Applied Wind Loads", "Snow Load Cases", "Load Factors", "Load Combinations", _
        "General Loads", "Purlin Runs", "Section Catalogue"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
    End Using
  End Sub

  <Fact>
  Public Sub SavedProjectReopensAndJoinsTheRecentList()
    ' A Guid name keeps separate runs of the tests from sharing a file.
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    Try
      Using window As MainWindow = DesignedWindow()
        Dim saved As Project = window.CurrentProject
        window.SaveProject(file)
        ' Reopening the saved file builds a new Project, so the checks compare saved values, not
        ' the same object.
        window.OpenProject(file)
        Assert.NotSame(saved, window.CurrentProject)
        Assert.Equal("J-101", window.CurrentProject.JobNumber)
        Assert.Equal(Purlins(saved).Select(Function(p) p.SelectedSectionName), Purlins(window.CurrentProject).Select(Function(p) p.SelectedSectionName))
      End Using
      ' Read after the window is disposed: the saved and reopened file must be entry 0 of the
      ' recent projects list.
      Dim recent As New TallaTra.Solrorel.Toolkit5.Projects.Projects()
      recent.Load(Path.Combine(SettingsFolder, "Solrorel Toolkit 5", "Projects.xml"))
      Assert.Equal(file, recent.ProjectPath(0))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub CalculateGivesPressuresAndSelectedSections()
    Using window As MainWindow = DesignedWindow()
      Dim p As Project = window.CurrentProject
      Assert.True(p.DynamicPressures.RoofDynamicPressureWindDirections(0).DynamicPressure_q > 0)
      Dim zone As OverallAppliedWindLoadZone = p.OverallAppliedWindLoads.RoofOverallAppliedWindLoadFrames(0).OverallAppliedWindLoadFaces(0).OverallAppliedWindLoadZones(0)
      Assert.True(zone.OverallAppliedLoad_Suction < 0)
      Assert.Equal(6, Purlins(p).Count)
      For Each purlin As BayPurlin In Purlins(p)
        ' Each section is looked up by name in the catalogue that OpenWindow imported, so a
        ' non-null item means the design chose a catalogue section.
        Assert.NotNull(TallaTra.Solrorel.Sections.Sections.SharedInstance.MultibeamSections.Item(purlin.SelectedSectionName))
        Assert.True(purlin.UnfactoredWindUpliftLoad_kNm2 > 0)
        Assert.False(purlin.SectionFailed)
      Next
    End Using
  End Sub

  <Fact>
  Public Sub GridEditOfALoadFactorChangesTheDesign()
    Using window As MainWindow = DesignedWindow()
      Dim purlin As BayPurlin = Purlins(window.CurrentProject)(0)
      Dim before As Double = purlin.WorstCaseAppliedLoadCombination_Factored_Downward_kNm2
      Dim tree As TreeView = window.Controls.OfType(Of TreeView).Single()
      tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Load Factors")
      Dim panel As Panel = window.Controls.OfType(Of Panel).Single()
      Dim grid As DataGrid = CType(panel.Controls(0).Controls(0), DataGrid)
      Dim value As DataGridNumericTextBoxColumn = CType(grid.TableStyles(0).GridColumnStyles("Value"), DataGridNumericTextBoxColumn)
      ' Making row 1's Value cell current starts an edit in its numeric text box; row 1 is the
      ' Download Condition 1 Super factor that the assertion reads.
      grid.CurrentCell = New DataGridCell(1, grid.TableStyles(0).GridColumnStyles.IndexOf(value))
      value.NumericTextBox.Text = "3"
      ' Moving the current cell elsewhere commits the typed text, as leaving the cell does.
      grid.CurrentCell = New DataGridCell(0, 0)
      Assert.Equal(3.0, window.CurrentProject.LoadFactors("Download Condition 1 Super").Value)
      Assert.True(purlin.WorstCaseAppliedLoadCombination_Factored_Downward_kNm2 > before)
    End Using
  End Sub

  ''' <summary>
  ''' The plan view is the first control on the second tab page.
  ''' </summary>
  Friend Shared Function PlanView(ByVal window As MainWindow) As DesignView
    Return CType(window.Controls.OfType(Of TabControl).Single().TabPages(1).Controls(0), DesignView)
  End Function

  ''' <summary>
  ''' An event on the plan's surface as the mouse or keyboard gives it; mouse points are in the
  ''' drawing's mm.
  ''' </summary>
  Private Shared Sub Raise(ByVal plan As DesignView, ByVal method As String, ByVal e As EventArgs)
    ' Handlers are raised on the view's one DesignSurface by reflection, with the method matched
    ' by name and by e's exact runtime type.
    Dim surface As Control = plan.Controls.OfType(Of DesignSurface).Single()
    surface.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(surface, New Object() {e})
  End Sub

  Friend Shared Sub Mouse(ByVal plan As DesignView, ByVal method As String, ByVal at As Point)
    ' Millimetres become pixels by multiplying by the plan's zoom and rounding with CInt.
    Raise(plan, method, New MouseEventArgs(MouseButtons.Left, 1, CInt(at.X * plan.Zoom), CInt(at.Y * plan.Zoom), 0))
  End Sub

  <Fact>
  Public Sub PlanDrawsTheProjectAndADraggedPurlinMovesItsRunAcross()
    Using window As MainWindow = DesignedWindow()
      Dim plan As DesignView = PlanView(window)
      Dim purlin As BayPurlin = Purlins(window.CurrentProject)(0)
      ' The building is drawn first, and each purlin graphic carries its BayPurlin as its tag, in
      ' the same order that Purlins gives.
      Assert.IsType(Of BayGraphic)(plan.DrawingObjects(0))
      Assert.Equal(Purlins(window.CurrentProject), plan.DrawingObjects.OfType(Of PurlinPlanGraphic).Select(Function(g) g.Tag))
      Dim drawn As GraphicObject = plan.FindVisibleObjectWithTag(purlin)
      Dim drawnAt As Point = drawn.Position
      ' The grab point is 1 m along from the purlin's drawn position and 30 mm off it in y, so the
      ' press picks that purlin.
      Dim grab As Point = drawnAt + New Size(1000, -30)
      Dim before As TallaTra.Drawing.Point3DR = purlin.StartCoordinates_mm
      Mouse(plan, "OnMouseDown", grab)
      ' The move and the release are at the same point, 0.8 m along and 1.2 m across from the
      ' grab.
      Mouse(plan, "OnMouseMove", grab + New Size(800, -1200))
      Mouse(plan, "OnMouseUp", grab + New Size(800, -1200))
      Dim shown As PropertyView = window.Controls.OfType(Of Panel).Single().Controls.OfType(Of PropertyView).Single()
      Assert.IsType(Of BayPurlinUIAdaptor)(shown.SelectedObject)
      ' Dragged 1.2 m towards the apex and 0.8 m along, the run keeps its line along the building.
      Assert.Equal(drawnAt.X, drawn.Position.X)
      ' The run keeps its x while its y grows by about 1200 mm, and every purlin of that run,
      ' matched by StartPurlinID, takes the new y.
      Assert.Equal(before.X, purlin.StartCoordinates_mm.X, 6)
      Assert.InRange(purlin.StartCoordinates_mm.Y - before.Y, 1100, 1300)
      For Each other As BayPurlin In Purlins(window.CurrentProject).Where(Function(p) p.StartPurlinID = purlin.StartPurlinID)
        Assert.Equal(purlin.StartCoordinates_mm.Y, other.StartCoordinates_mm.Y)
      Next
      ' The graphic is found again after the redraw; its drawn y shrinks by about as much as the
      ' model y grew.
      Dim redrawnAt As Point = plan.FindVisibleObjectWithTag(purlin).Position
      Assert.Equal(drawnAt.X, redrawnAt.X)
      Assert.InRange(drawnAt.Y - redrawnAt.Y, 1100, 1300)
    End Using
  End Sub

  <Fact>
  Public Sub DeleteKeyOnAPurlinTakesItsRunOutOfEveryBay()
    Using window As MainWindow = DesignedWindow()
      Dim plan As DesignView = PlanView(window)
      Dim run As String = Purlins(window.CurrentProject)(0).StartPurlinID
      plan.SelectedObject = plan.FindVisibleObjectWithTag(Purlins(window.CurrentProject)(0))
      ' Delete on one purlin's graphic removes its whole run: 6 purlins become 3, none carries
      ' that run's id, and the plan's purlin graphics match those left.
      Raise(plan, "OnKeyDown", New KeyEventArgs(Keys.Delete))
      Assert.Equal(3, Purlins(window.CurrentProject).Count)
      Assert.DoesNotContain(run, Purlins(window.CurrentProject).Select(Function(p) p.StartPurlinID))
      Assert.Equal(Purlins(window.CurrentProject), plan.DrawingObjects.OfType(Of PurlinPlanGraphic).Select(Function(g) g.Tag))
    End Using
  End Sub

  ''' <summary>
  ''' A click on the drawn frames of a hipped roof, whose outline is its last wall only.
  ''' </summary>
  <Fact>
  Public Sub HippedFramesClickedShowTheBuilding()
    Using window As MainWindow = OpenWindow()
      window.NewProject()
      With window.CurrentProject.BuildingDimensions
        .RoofType = BuildingDimensions.RoofTypes.Hipped
        .LengthOfFaces1And3_mm = 30000
        .LengthOfFaces2And4_mm = 10000
        .WallHeight_mm = 6000
        .ApexHeight_mm = 6900
        .HippedRoofPitch_degrees = 10
      End With
      window.Calculate(False)
      Dim tabs As TabControl = window.Controls.OfType(Of TabControl).Single()
      ' Tab 2 holds the frames view; DoEvents lets it draw the frames before the click.
      tabs.SelectedIndex = 2
      Dim frames As DesignView = CType(tabs.SelectedTab.Controls(0), DesignView)
      Application.DoEvents()
      With window.CurrentProject.BuildingDimensions
        ' The click is at half the 10 m span and 6900 − 3000 = 3900 mm, that is (5000, 3900) mm;
        ' the doubles narrow to integers implicitly.
        Mouse(frames, "OnMouseDown", New Point(.LengthOfFaces2And4_mm / 2, .ApexHeight_mm - .WallHeight_mm / 2))
      End With
      Dim shown As PropertyView = window.Controls.OfType(Of Panel).Single().Controls.OfType(Of PropertyView).Single()
      Assert.Same(window.CurrentProject.BuildingDimensions, shown.SelectedObject)
    End Using
  End Sub

  <Fact>
  Public Sub ReportSavedAsWordDocumentHoldsJobTitleAndEachRunsSection()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".doc")
    Try
      Using window As MainWindow = DesignedWindow()
        window.CurrentProject.Title = "Grain Store"
        ' The report has a .doc name but is loaded as XML, so it must be well-formed; its p
        ' elements hold the job number and the title.
        window.ReportToWordDocument(file)
        Dim saved As New Xml.XmlDocument
        saved.Load(file)
        Dim paragraphs As String() = saved.SelectNodes("//p").Cast(Of Xml.XmlNode).Select(Function(p) p.InnerText).ToArray()
        Assert.Contains("Job number: J-101", paragraphs)
        Assert.Contains("Title: Grain Store", paragraphs)
        ' The fourth cell of each table row holds the section; Skip(1) drops the header row, and
        ' the rest follow the order that Purlins gives.
        Assert.Equal(Purlins(window.CurrentProject).Select(Function(p) p.SelectedSectionName), _
          saved.SelectNodes("//tr/td[4]").Cast(Of Xml.XmlNode).Skip(1).Select(Function(td) td.InnerText))
        Assert.Null(saved.SelectSingleNode("//a"))
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  ''' <summary>
  ''' Every transfer element is put in this namespace, both when written and when the export is read
  ''' back.
  ''' </summary>
  Private Shared ReadOnly TransferNamespace As Xml.Linq.XNamespace = "http://tempuri.org/XMLSchema.xsd"

  ''' <summary>
  ''' A transfer as a frame-design program writes it: a 10 m span duo-pitched building of 10 degrees
  ''' on four grid lines 6 m apart, each with two columns (to the rafter's top) and two rafters, and
  ''' three purlins a side in each bay from the rafter on one grid line to the next (right-hand ones
  ''' run back to it). Member ids are numbers, as the export's next free id needs.
  ''' </summary>
  Friend Shared Function TransferFile() As String
    ' Half the 10 m span times tan 10°, about 881.6 mm: the rafter's rise from the eaves to the
    ' apex.
    Dim rise As Double = 5000 * Math.Tan(10 * Math.PI / 180)
    Dim id As Func(Of Integer, Integer, Integer, Integer) = Function(kind, grid, side) kind + 2 * grid + side \ 10000
    ' Near-side purlins lie at y = d and run from grid line g to g + 1; far-side ones lie at y =
    ' 10000 − d and run back from g + 1 to g; each sits d × rise / 5000 above 6400 and is
    ' supported by the rafter on the next grid line, 3 bays × 2 sides × 3 in all, 18.
    Dim transfer As Xml.Linq.XElement =
      <PortalTransfer>
        <General>
          <ChangeControl ProgramName="Frame Design" TimeStamp="2024-03-01T10:00:00"/>
          <References><JobNumber>J-202</JobNumber><Title>Store</Title><Structure>Portal</Structure><Engineer>A N Other</Engineer></References>
          <Site><Location>Leeds</Location><OSReference>SE 300 340</OSReference><PostCode>LS1 1AA</PostCode>
            <SiteOrientation>0</SiteOrientation><Altitude>100</Altitude><SiteGroundLevels>0</SiteGroundLevels></Site>
          <Loads><Dead>0.25</Dead><Service>0.1</Service><Imposed>0.6</Imposed></Loads>
          <Wind><Code>BS6399</Code><Vb>22</Vb></Wind>
          <Snow><Code>BS6399</Code><Sb>0.4</Sb></Snow>
        </General>
        <FrameGeometry>
          <ChangeControl ProgramName="Frame Design" TimeStamp="2024-03-01T10:00:00"/>
          <%= From g In Enumerable.Range(0, 4) Select <GridLineList GridRef=<%= g + 1 %>><FrameReference>F<%= g + 1 %></FrameReference><DistAlongBuilding><%= g * 6000 %></DistAlongBuilding></GridLineList> %>
          <%= From g In Enumerable.Range(0, 4) From side In {0, 10000} Select
            <ColumnList Id=<%= id(20, g, side) %> SectionName="UC 203x203x46" Orientation="0">
              <StartCoords XCoord=<%= g * 6000 %> YCoord=<%= side %> ZCoord="0"/><EndCoords XCoord=<%= g * 6000 %> YCoord=<%= side %> ZCoord="6202"/></ColumnList> %>
          <%= From g In Enumerable.Range(0, 4) From side In {0, 10000} Select
            <RafterList Id=<%= id(10, g, side) %> SectionName="UB 406x140x39">
              <StartCoords XCoord=<%= g * 6000 %> YCoord=<%= side %> ZCoord="6000"/><EndCoords XCoord=<%= g * 6000 %> YCoord="5000" ZCoord=<%= 6000 + rise %>/>
              <MemberType><%= If(side = 0, "LH Rafter", "RH Rafter") %></MemberType></RafterList> %>
        </FrameGeometry>
        <PurlinList>
          <ChangeControl ProgramName="Frame Design" TimeStamp="2024-03-01T10:00:00"/>
          <%= From g In Enumerable.Range(0, 3) From side In {0, 10000} Select
            <MemberPurlinList ParentId=<%= id(10, g, side) %>>
              <%= From d In {300, 2500, 4700} Let y = Math.Abs(side - d), x0 = 6000 * (g + side \ 10000), x1 = 6000 * (g + 1 - side \ 10000) Select
                <Purlins Id=<%= id(1000 + d, g, side) %> SheetingDim="400" DistAlongMember=<%= d %>>
                  <StartCoords XCoord=<%= x0 %> YCoord=<%= y %> ZCoord=<%= 6400 + d * rise / 5000 %>/><EndCoords XCoord=<%= x1 %> YCoord=<%= y %> ZCoord=<%= 6400 + d * rise / 5000 %>/>
                  <SectionSize SectionName="P175/140" Manufacturer="Ward" RangeName="MultiBeam"/><SupportMemberId><%= id(10, g + 1, side) %></SupportMemberId></Purlins> %>
            </MemberPurlinList> %>
        </PurlinList>
      </PortalTransfer>
    ' The literal carries no namespace, so each element, the root included, is moved into
    ' TransferNamespace before saving.
    For Each element As Xml.Linq.XElement In transfer.DescendantsAndSelf()
      element.Name = TransferNamespace + element.Name.LocalName
    Next
    TransferFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    transfer.Save(TransferFile)
  End Function

  ''' <summary>The transfer imported, the purlin settings dialog accepted as offered or closed.</summary>
  Friend Shared Function ImportedWindow(ByVal file As String, ByVal accept As Boolean) As MainWindow
    Dim window As MainWindow = OpenWindow()
    ' The import shows a modal purlin settings dialog; this timer ticks during it, accepts or
    ' closes each modal form, and is disposed once the import returns.
    Using answer As New Timer With {.Interval = 50, .Enabled = True}
      AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) If accept Then f.AcceptButton.PerformClick() Else f.Close())
      window.ImportTransfer(file)
    End Using
    Return window
  End Function

  <Fact>
  Public Sub TransferImportsIntoAProjectWithItsFramesBaysAndPurlinsAndShowsItsParts()
    Dim file As String = TransferFile()
    Try
      Using window As MainWindow = ImportedWindow(file, True)
        Dim p As Project = window.CurrentProject
        Assert.Same(Project.SharedInstance, p)
        Assert.Equal(New Object() {"J-202", file, 1, BuildingDimensions.RoofTypes.DuoPitched, 10.0F}, New Object() {p.JobNumber, p.PortalTransferPath, _
          p.BuildingDimensions.BuildingDimensionsFrames.Count, p.BuildingDimensions.RoofType, p.BuildingDimensions.Face1RoofPitch_degrees})
        Assert.Equal(New Double() {6000, 6000, 6000}, p.BuildingDimensions.BuildingBays.AlongTheBuildingBays.Cast(Of Bay).Select(Function(b) CDbl(b.BaySize_mm)))
        Assert.Equal(18, Purlins(p).Count)
        Dim tree As TreeView = window.Controls.OfType(Of TreeView).Single()
        ' The transfer node's fourth child, then the first child three levels down, reaches one
        ' imported purlin.
        Dim purlin As TreeNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Portal Transfer").Nodes(3).Nodes(0).Nodes(0).Nodes(0)
        tree.SelectedNode = purlin
        Assert.IsType(Of TallaTra.Solrorel.Toolkit5.Links.Fastrak.PurlinUIAdaptor)(CType(window.Controls.OfType(Of Panel).Single().Controls(0).Controls("pgr"), PropertyGrid).SelectedObject)
      End Using
      ' Read after the window is disposed: the imported file must be first in the recent transfers
      ' list.
      Dim recent As New TallaTra.Solrorel.Toolkit5.Links.Fastrak.PortalTransfers()
      recent.Load(Path.Combine(SettingsFolder, "Solrorel Toolkit 5", "PortalTransfers.xml"), "")
      Assert.Equal(file, recent.PortalTransferPath(0))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub ClosingThePurlinSettingsCancelsTheImportOfPurlinsAndSaysSo()
    Dim file As String = TransferFile()
    Try
      Using window As MainWindow = ImportedWindow(file, False)
        ' Closing the dialog keeps the three bays of the frames but brings in no purlins, and the
        ' status bar reports the cancel.
        Assert.Equal("Import Cancelled", window.Controls.OfType(Of StatusBar).Single().Text)
        Assert.Equal(3, window.CurrentProject.BuildingDimensions.BuildingBays.AlongTheBuildingBays.Count)
        Assert.Empty(Purlins(window.CurrentProject))
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub DesignedPurlinsExportIntoATransferTheShippedSchemaValidates()
    Dim file As String = TransferFile()
    Dim exported As String = file & ".out"
    Try
      Dim designed As List(Of String)
      Using window As MainWindow = ImportedWindow(file, True)
        ' Calculate(True) redesigns the imported purlins before the export.
        window.Calculate(True)
        window.ExportTransfer(exported)
        ' Section names are turned into the references a transfer holds, so they can be compared
        ' with the export.
        designed = Purlins(window.CurrentProject).Select(Function(p) TallaTra.Solrorel.Sections.Sections.SharedInstance.MultibeamSections.Mark3Reference(p.SelectedSectionName)).ToList()
      End Using
      Dim settings As New Xml.XmlReaderSettings With {.ValidationType = Xml.ValidationType.Schema}
      settings.ValidationFlags = settings.ValidationFlags Or Xml.Schema.XmlSchemaValidationFlags.ReportValidationWarnings
      settings.Schemas.Add(Nothing, Path.Combine(DataFolder, "PortalTransfer.xsd"))
      ' Any schema error or warning is thrown from the handler, so the load fails unless the
      ' export validates.
      AddHandler settings.ValidationEventHandler, Sub(sender, e) Throw e.Exception
      Dim written As List(Of Xml.Linq.XElement) = Xml.Linq.XDocument.Load(Xml.XmlReader.Create(exported, settings)).Descendants(TransferNamespace + "Purlins").ToList()
      ' The design must have replaced the imported P175/140 on every purlin.
      Assert.DoesNotContain("P175/140", designed)
      ' Both lists are sorted, so the sections written must match but their order need not.
      Assert.Equal(designed.OrderBy(Function(s) s), written.Select(Function(e) e.Element(TransferNamespace + "SectionSize").@SectionName).OrderBy(Function(s) s))
      ' The six distinct y values are the import's 300, 2500 and 4700 and 10000 minus each, so
      ' every purlin keeps its place.
      Assert.Equal(New Double() {300, 2500, 4700, 5300, 7500, 9700}, written.Select(Function(e) CDbl(e.Element(TransferNamespace + "StartCoords").@YCoord)).Distinct().OrderBy(Function(y) y))
    Finally
      IO.File.Delete(file)
      IO.File.Delete(exported)
    End Try
  End Sub

End Class
