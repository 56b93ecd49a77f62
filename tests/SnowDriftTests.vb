Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports TallaTra.Solrorel.Toolkit5
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Solrorel.Toolkit5.UserControls.DesignView
Imports TallaTra.Windows.Forms

''' <summary>
''' Snow drift cases added, edited and removed in the main window, behind the licence check.
''' </summary>
Public Class SnowDriftTests

  ''' <summary>
  ''' Text typed into the property view's entry of that label, committed as its text box commits it.
  ''' </summary>
  Private Shared Sub Type(ByVal window As MainWindow, ByVal label As String, ByVal text As String)
    Dim grid As PropertyGrid = CType(window.Controls.OfType(Of Panel).Single().Controls.OfType(Of PropertyView).Single().Controls("pgr"), PropertyGrid)
    Dim errorText As String = Nothing
    Assert.True(CObj(grid.SelectedGridItem.Parent.GridItems(label)).SetValue(text, errorText))
  End Sub

  Private Shared Function DownwardLoad(ByVal window As MainWindow) As Double
    Return MainWindowTests.Purlins(window.CurrentProject)(0).WorstCaseAppliedLoadCombination_Factored_Downward_kNm2
  End Function

  ''' <summary>
  ''' A 6 m drift behind a 1.2 m parapet at the eaves, over the first purlin run, typed in the new
  ''' case's property view: its load and drawing, through Save and Open, until the case selected in
  ''' the tree is removed with the toolbar.
  ''' </summary>
  <Fact>
  Public Sub DriftCaseLoadsThePurlinUnderItThroughSaveAndOpenUntilRemoved()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    Try
      Using window As MainWindow = MainWindowTests.DesignedWindow()
        Dim before As Double = DownwardLoad(window)
        window.AddSnowLoadCase()
        Type(window, "HorizontalDimension_b1_mm", "10000")
        Type(window, "ObstructionVerticalHeights_ho1_mm", "1200")
        Type(window, "Drift1_Origin_mm", "x:0, y:100")
        Dim drifted As Double = DownwardLoad(window)
        Assert.True(drifted > before + 1)
        Assert.Same(window.CurrentProject.SnowLoadCases(0), MainWindowTests.PlanView(window).DrawingObjects.OfType(Of SnowDriftPlanGraphic).Single().Tag)
        window.SaveProject(file)
        window.OpenProject(file)
        window.Calculate(False)
        Assert.Equal(drifted, DownwardLoad(window), 9)
        Dim tree As TreeView = window.Controls.OfType(Of TreeView).Single()
        tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Snow Load Cases").Nodes(0)
        Dim toolbar As ToolBar = window.Controls.OfType(Of ToolBar).Single()
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(toolbar, _
          New Object() {New ToolBarButtonClickEventArgs(toolbar.Buttons.Cast(Of ToolBarButton).Single(Function(b) b.Text = "Remove Snow Load Case"))})
        Assert.Equal(0, window.CurrentProject.SnowLoadCases.Count)
        Assert.Equal(before, DownwardLoad(window), 9)
        Assert.Empty(MainWindowTests.PlanView(window).DrawingObjects.OfType(Of SnowDriftPlanGraphic))
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

End Class
