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

  Private Shared ReadOnly SettingsFolder As String = Path.Combine(Path.GetTempPath(), "MainWindowTests")

  Private Shared Function OpenWindow() As MainWindow
    StandInLicence.Register()
    Catalogue.EnsureImported()
    Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", SettingsFolder)
    Dim window As New MainWindow()
    window.Show()
    Return window
  End Function

  ''' <summary>
  ''' A 30 x 10 m duo-pitched building in 5 bays on a site of Vb 22 m/s, entered as the property
  ''' view enters it, then calculated, and two purlin runs over all five bays added.
  ''' </summary>
  Private Shared Function DesignedWindow() As MainWindow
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
    window.Calculate(False)
    window.AddPurlinRun(New PurlinRun With {.NumberOfBaySpans = 5, .Distance_mm = 1200})
    window.AddPurlinRun(New PurlinRun With {.NumberOfBaySpans = 5, .Distance_mm = 3700})
    Return window
  End Function

  Private Shared Function Purlins(ByVal p As Project) As List(Of BayPurlin)
    Purlins = New List(Of BayPurlin)
    For Each bay As Bay In p.BuildingDimensions.BuildingBays.AlongTheBuildingBays
      Purlins.AddRange(bay.BayPurlins.Cast(Of BayPurlin))
    Next
  End Function

  <Fact>
  Public Sub NewProjectIsSharedWithDefaultsAndListedInTheTree()
    Using window As MainWindow = OpenWindow()
      window.NewProject()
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
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    Try
      Using window As MainWindow = DesignedWindow()
        Dim saved As Project = window.CurrentProject
        window.SaveProject(file)
        window.OpenProject(file)
        Assert.NotSame(saved, window.CurrentProject)
        Assert.Equal("J-101", window.CurrentProject.JobNumber)
        Assert.Equal(Purlins(saved).Select(Function(p) p.SelectedSectionName), Purlins(window.CurrentProject).Select(Function(p) p.SelectedSectionName))
      End Using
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
      grid.CurrentCell = New DataGridCell(1, grid.TableStyles(0).GridColumnStyles.IndexOf(value))
      value.NumericTextBox.Text = "3"
      grid.CurrentCell = New DataGridCell(0, 0)
      Assert.Equal(3.0, window.CurrentProject.LoadFactors("Download Condition 1 Super").Value)
      Assert.True(purlin.WorstCaseAppliedLoadCombination_Factored_Downward_kNm2 > before)
    End Using
  End Sub

  Private Shared Function PlanView(ByVal window As MainWindow) As DesignView
    Return CType(window.Controls.OfType(Of TabControl).Single().TabPages(1).Controls(0), DesignView)
  End Function

  ''' <summary>
  ''' An event on the plan's surface as the mouse or keyboard gives it; mouse points are in the
  ''' drawing's mm.
  ''' </summary>
  Private Shared Sub Raise(ByVal plan As DesignView, ByVal method As String, ByVal e As EventArgs)
    Dim surface As Control = plan.Controls.OfType(Of DesignSurface).Single()
    surface.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(surface, New Object() {e})
  End Sub

  Private Shared Sub Mouse(ByVal plan As DesignView, ByVal method As String, ByVal at As Point)
    Raise(plan, method, New MouseEventArgs(MouseButtons.Left, 1, CInt(at.X * plan.Zoom), CInt(at.Y * plan.Zoom), 0))
  End Sub

  <Fact>
  Public Sub PlanDrawsTheProjectAndADraggedPurlinMovesItsRunAcross()
    Using window As MainWindow = DesignedWindow()
      Dim plan As DesignView = PlanView(window)
      Dim purlin As BayPurlin = Purlins(window.CurrentProject)(0)
      Assert.IsType(Of BayGraphic)(plan.DrawingObjects(0))
      Assert.Equal(Purlins(window.CurrentProject), plan.DrawingObjects.OfType(Of PurlinPlanGraphic).Select(Function(g) g.Tag))
      Dim drawn As GraphicObject = plan.FindVisibleObjectWithTag(purlin)
      Dim drawnAt As Point = drawn.Position
      Dim grab As Point = drawnAt + New Size(1000, -30)
      Dim before As TallaTra.Drawing.Point3DR = purlin.StartCoordinates_mm
      Mouse(plan, "OnMouseDown", grab)
      Mouse(plan, "OnMouseMove", grab + New Size(800, -1200))
      Mouse(plan, "OnMouseUp", grab + New Size(800, -1200))
      Dim shown As PropertyView = window.Controls.OfType(Of Panel).Single().Controls.OfType(Of PropertyView).Single()
      Assert.IsType(Of BayPurlinUIAdaptor)(shown.SelectedObject)
      ' Dragged 1.2 m towards the apex and 0.8 m along, the run keeps its line along the building.
      Assert.Equal(drawnAt.X, drawn.Position.X)
      Assert.Equal(before.X, purlin.StartCoordinates_mm.X, 6)
      Assert.InRange(purlin.StartCoordinates_mm.Y - before.Y, 1100, 1300)
      For Each other As BayPurlin In Purlins(window.CurrentProject).Where(Function(p) p.StartPurlinID = purlin.StartPurlinID)
        Assert.Equal(purlin.StartCoordinates_mm.Y, other.StartCoordinates_mm.Y)
      Next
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
      Raise(plan, "OnKeyDown", New KeyEventArgs(Keys.Delete))
      Assert.Equal(3, Purlins(window.CurrentProject).Count)
      Assert.DoesNotContain(run, Purlins(window.CurrentProject).Select(Function(p) p.StartPurlinID))
      Assert.Equal(Purlins(window.CurrentProject), plan.DrawingObjects.OfType(Of PurlinPlanGraphic).Select(Function(g) g.Tag))
    End Using
  End Sub

End Class
