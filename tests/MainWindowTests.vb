Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports BreComponents
Imports TallaTra.Solrorel.Toolkit5
Imports TallaTra.Solrorel.Toolkit5.Projects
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

  <Fact>
  Public Sub ReportSavedAsWordDocumentHoldsJobTitleAndEachRunsSection()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".doc")
    Try
      Using window As MainWindow = DesignedWindow()
        window.CurrentProject.Title = "Grain Store"
        window.ReportToWordDocument(file)
        Dim saved As New Xml.XmlDocument
        saved.Load(file)
        Dim paragraphs As String() = saved.SelectNodes("//p").Cast(Of Xml.XmlNode).Select(Function(p) p.InnerText).ToArray()
        Assert.Contains("Job number: J-101", paragraphs)
        Assert.Contains("Title: Grain Store", paragraphs)
        Assert.Equal(Purlins(window.CurrentProject).Select(Function(p) p.SelectedSectionName), _
          saved.SelectNodes("//tr/td[4]").Cast(Of Xml.XmlNode).Skip(1).Select(Function(td) td.InnerText))
        Assert.Null(saved.SelectSingleNode("//a"))
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

End Class
