Imports System.Linq
Imports System.Windows.Forms
Imports TallaTra.Solrorel.Toolkit5
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Windows.Forms

''' <summary>
''' The main window joined to the open project: its content panel, the general loads and the
''' recent transfers, behind the licence check.
''' </summary>
Public Class MainWindowFollowsTests

  ''' <summary>
  ''' The content panel is the window's only Panel; the control named pgr inside its first child,
  ''' found by name, is the property grid.
  ''' </summary>
  Private Shared Function Shown(ByVal window As MainWindow) As PropertyGrid
    Return CType(window.Controls.OfType(Of Panel).Single().Controls(0).Controls("pgr"), PropertyGrid)
  End Function

  ''' <summary>
  ''' Only top-level nodes are searched; Single throws unless exactly one has this text.
  ''' </summary>
  Private Shared Sub SelectNode(ByVal window As MainWindow, ByVal text As String)
    Dim tree As TreeView = window.Controls.OfType(Of TreeView).Single()
    tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = text)
  End Sub

  <Fact>
  Public Sub AfterNewThePanelShowsTheNewProjectsSite()
    Using window As MainWindow = MainWindowTests.OpenWindow()
      window.NewProject()
      ' The Site node is selected while the first new project is current; the second NewProject
      ' must rebind the panel to the new project's Site rather than leave the first one shown.
      SelectNode(window, "Site")
      window.NewProject()
      Assert.Same(window.CurrentProject.Site, Shown(window).SelectedObject)
    End Using
  End Sub

  <Fact>
  Public Sub GeneralLoadsEditedInThePropertyViewReachEveryPurlinsDesign()
    Using window As MainWindow = MainWindowTests.DesignedWindow()
      Dim purlin As BayPurlin = MainWindowTests.Purlins(window.CurrentProject)(0)
      Dim before As Double = purlin.WorstCaseAppliedLoadCombination_Factored_Downward_kNm2
      SelectNode(window, "General Loads")
      Dim grid As PropertyGrid = Shown(window)
      ' Held As Object, so Select and SetValue bind late, by name, at run time.
      Dim dead As Object = grid.SelectedGridItem.Parent.GridItems("UnfactoredDeadLoad_kNm2")
      dead.Select()
      ' What the grid's text box does when 0.5 is typed and Enter pressed.
      dead.SetValue("0.5", "")
      ' The edit must reach the purlin's own load, and raising the dead load from 0.25 to 0.5 must
      ' raise its factored downward load.
      Assert.Equal(0.5, purlin.UnfactoredDeadLoad_kNm2)
      Assert.True(purlin.WorstCaseAppliedLoadCombination_Factored_Downward_kNm2 > before)
    End Using
  End Sub

  <Fact>
  Public Sub AnImportedTransferIsOfferedInAReopenedWindowAndChoosingItImportsIt()
    Dim file As String = MainWindowTests.TransferFile()
    Try
      ' Importing and accepting records the transfer in the recent list under the tests' settings
      ' folder; the window is disposed before a new one reads that list.
      MainWindowTests.ImportedWindow(file, True).Dispose()
      Using window As MainWindow = MainWindowTests.OpenWindow()
        Dim import As ToolBarButton = window.Controls.OfType(Of ToolBar).Single().Buttons.Cast(Of ToolBarButton).Single(Function(b) b.Text = "Import Transfer")
        Dim offered As MenuItem = import.DropDownMenu.MenuItems(0)
        Assert.Equal(file, offered.Text)
        ' Choosing the offered file brings up a modal dialog that blocks PerformClick; this timer
        ' still ticks on the UI thread and presses each modal form's accept button.
        Using answer As New Timer With {.Interval = 50, .Enabled = True}
          AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.AcceptButton.PerformClick())
          offered.PerformClick()
        End Using
        Assert.Equal(file, window.CurrentProject.PortalTransferPath)
        ' 3 bays × 2 sides × 3 purlins gives 18.
        Assert.Equal(18, MainWindowTests.Purlins(window.CurrentProject).Count)
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub AfterAnImportNewLeavesNoPortalTransferInTheTree()
    Dim file As String = MainWindowTests.TransferFile()
    Try
      Using window As MainWindow = MainWindowTests.ImportedWindow(file, True)
        Dim tree As TreeView = window.Controls.OfType(Of TreeView).Single()
        Assert.Contains("Portal Transfer", tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        window.NewProject()
        Assert.DoesNotContain("Portal Transfer", tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

End Class
