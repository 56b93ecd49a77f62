Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports TallaTra.Configuration
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Windows.Forms

''' <summary>
''' The main window: the open project's parts in the tree, the selected part in the content panel
''' (a property view, or a grid for the bound lists), messages in the Output tab and the project
''' commands on the toolbar. Fields set by the Initialize hooks have no initializers, because the
''' hooks run inside the base constructor, before this class's initializers.
''' </summary>
Public Class MainWindow
  Inherits ExplorerFormBase

  Private _output As OutputList
  Private _recent As ContextMenu
  Private _projects As Projects.Projects
  Private _projectsPath As String
  Private _project As Project
  Private WithEvents _site As Site
  Private _calculating As Boolean
  Private WithEvents _plan As DesignView
  Private WithEvents _frames As DesignView
  Private _planHeight As Double
  Private _planLeft As Double
  Private _shown As Object

  Public Sub New()
    MyBase.New()
    Me.Text = "Solrorel Toolkit 5"
    Me.ClientSize = New Size(900, 650)
    Dim settingsFolder As String = ApplicationSettings.SharedInstance("SettingsFolder", _
      Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Solrorel Toolkit 5")).Value
    Directory.CreateDirectory(settingsFolder)
    _projectsPath = Path.Combine(settingsFolder, "Projects.xml")
    _projects = New Projects.Projects
    _projects.Load(_projectsPath)
    FillRecent()
    _transfersPath = Path.Combine(settingsFolder, "PortalTransfers.xml")
    _transfers = New Links.Fastrak.PortalTransfers
    _transfers.Load(_transfersPath, TransferSchema)
    FillTransfers()
    AddHandler Project.StatusUpdate, AddressOf ProjectStatusUpdate
    AddHandler Project.LoadStatusUpdate, AddressOf FileStatusUpdate
    AddHandler Project.SaveStatusUpdate, AddressOf FileStatusUpdate
    AddHandler Project.IsDesignDirtyChanged, AddressOf DesignDirtyChanged
    RefreshTree()
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The project's events are Shared, so a closed window must leave them.
    RemoveHandler Project.StatusUpdate, AddressOf ProjectStatusUpdate
    RemoveHandler Project.LoadStatusUpdate, AddressOf FileStatusUpdate
    RemoveHandler Project.SaveStatusUpdate, AddressOf FileStatusUpdate
    RemoveHandler Project.IsDesignDirtyChanged, AddressOf DesignDirtyChanged
    MyBase.Dispose(disposing)
  End Sub

  Protected Overrides Sub InitializeToolbar()
    For Each command As String In New String() {"New", "Open", "Save", "Save As", "Recent", "Calculate", "Add Purlin Run", "Add Snow Load Case", "Remove Snow Load Case", "Re-select Sections", "Import Transfer", "Export Transfer", "Export Drawing"}
      tbr.Buttons.Add(command)
    Next
    _recent = New ContextMenu
    tbr.Buttons(4).Style = ToolBarButtonStyle.DropDownButton
    tbr.Buttons(4).DropDownMenu = _recent
    _recentTransfers = New ContextMenu
    For Each button As ToolBarButton In tbr.Buttons
      If button.Text = "Import Transfer" Then
        button.Style = ToolBarButtonStyle.DropDownButton
        button.DropDownMenu = _recentTransfers
      End If
    Next
    AddReportButtons()
  End Sub

  Protected Overrides Sub InitializeTabControl()
    Dim page As New TabPage("Output")
    tab.TabPages.Add(page)
    _output = New OutputList
    _output.Show(page)
    tab.Height = 300
    _plan = AddDesignView("Plan")
    _frames = AddDesignView("Frames")
  End Sub

  Protected Overrides Sub InitializeStatusBar()
    stb.Text = ""
    pbr.Dock = DockStyle.Right
    stb.Controls.Add(pbr)
  End Sub

  Public ReadOnly Property CurrentProject() As Project
    Get
      Return _project
    End Get
  End Property

#Region " Commands "

  Private Sub tbr_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tbr.ButtonClick
    Try
      Select Case e.Button.Text
        Case "New" : NewProject()
        Case "Open" : OpenProject(AskPath(New OpenFileDialog))
        Case "Save" : SaveProject(If(_project.ProjectPath = "", AskPath(New SaveFileDialog), _project.ProjectPath))
        Case "Save As" : SaveProject(AskPath(New SaveFileDialog))
        Case "Calculate" : Calculate(False)
        Case "Add Purlin Run" : AskPurlinRun()
        Case "Add Snow Load Case" : AddSnowLoadCase()
        Case "Remove Snow Load Case" : If TypeOf tvw.SelectedNode?.Tag Is SnowLoadCase Then RemoveSnowLoadCase(tvw.SelectedNode.Tag)
        Case "Re-select Sections" : Calculate(True)
        Case "Export Drawing" : ExportDrawing()
      End Select
    Catch ex As Exception
      ReportError(ex)
    End Try
  End Sub

  Private Sub RecentClick(ByVal sender As Object, ByVal e As EventArgs)
    Try
      OpenProject(CType(sender, MenuItem).Text)
    Catch ex As Exception
      ReportError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' A new project with the defaults the code sets: its frames, bays and supports laid out and the
  ''' default load factors and combinations. Making the project starts the BRE components, so this
  ''' is where their licence check stands.
  ''' </summary>
  Public Sub NewProject()
    Dim newProject As New Project
    Project.SharedInstance = newProject
    With newProject.BuildingDimensions
      .UpdateFrames()
      .UpdateAndDuplicateGeneralBays()
      .UpdateBaySupports()
    End With
    newProject.LoadFactors.SetDefaults()
    newProject.LoadCombinations.SetDefaults()
    _transfer = Nothing
    ShowProject(newProject)
  End Sub

  Public Sub OpenProject(ByVal projectPath As String)
    If projectPath = "" Then Return
    ' Snow load cases read the shared project while a file is read, so one must exist first.
    If Project.SharedInstance Is Nothing Then Project.SharedInstance = New Project
    _transfer = Nothing
    ShowProject(Project.Load(projectPath))
    AddRecent()
  End Sub

  Public Sub SaveProject(ByVal projectPath As String)
    If projectPath = "" Then Return
    _project.Save(projectPath)
    AddRecent()
    ShowProject(_project)
  End Sub

  ''' <summary>
  ''' The calculation chain in the order the code needs: the building's frames, bays and supports,
  ''' dynamic pressures, external then internal pressure coefficients, the overall applied wind
  ''' loads and the purlins, each with the project's general loads as a loaded project gives them
  ''' (alwaysSelect re-selects every purlin's section).
  ''' </summary>
  Public Sub Calculate(ByVal alwaysSelect As Boolean)
    If _calculating Then Return
    _calculating = True
    Try
      With _project.BuildingDimensions
        .UpdateFrames()
        ' A changed number of bays is laid out afresh, in equal bays; otherwise each bay keeps its size.
        With .BuildingBays
          If .AlongTheBuildingBays.Count <> .NumberOfBaysAlongTheBuilding Then .UpdateBaysAlongTheBuilding()
          If .AcrossTheBuildingBays.Count <> .NumberOfBaysAcrossTheBuilding Then .UpdateBaysAcrossTheBuilding()
        End With
        .UpdateAndDuplicateGeneralBays()
        .UpdateBaySupports()
      End With
      _project.DynamicPressures.Calculate()
      _project.ExternalPressureCoefficients.Calculate()
      _project.InternalPressureCoefficients.Calculate()
      _project.OverallAppliedWindLoads.Calculate()
      _project.CopyGeneralLoadsToPurlins()
      _project.UpdateBayPurlins(alwaysSelect)
      _project.IsDesignDirty = False
    Finally
      _calculating = False
    End Try
    ReportPurlins()
    RefreshTree()
    DrawProject()
  End Sub

  Private Sub AskPurlinRun()
    Dim run As New PurlinRun
    run.NumberOfBaySpans = _project.BuildingDimensions.BuildingBays.NumberOfBaysAlongTheBuilding
    Using dialog As New Form
      Dim grid As New PropertyGrid
      Dim ok As New Button
      grid.Dock = DockStyle.Fill
      grid.SelectedObject = run
      ok.Text = "Add"
      ok.Dock = DockStyle.Bottom
      ok.DialogResult = DialogResult.OK
      dialog.Text = "Add Purlin Run"
      dialog.Controls.AddRange(New Control() {grid, ok})
      dialog.AcceptButton = ok
      If dialog.ShowDialog(Me) = DialogResult.OK Then AddPurlinRun(run)
    End Using
  End Sub

  ''' <summary>
  ''' Adds the run to the along bays of its frame and re-selects the sections; a run the code
  ''' refuses (its start distance is not valid) is reported.
  ''' </summary>
  Public Sub AddPurlinRun(ByVal run As PurlinRun)
    Dim bays As Bays = _project.BuildingDimensions.BuildingDimensionsFrames(run.FrameNumber - 1).BuildingBays.AlongTheBuildingBays
    Dim start As BayPurlin = bays.AddPurlinRun(bays(run.StartBayNumber - 1).BayPurlins, run.SystemType, run.NumberOfBaySpans, _
      run.StartBaySpanType, run.BayPosition, run.DistanceFromType, run.Distance_mm, run.RestrictSectionSelection, _
      run.RestrictToSectionDepth, run.DeflectionLimit_Downward, run.DeflectionLimit_Upward, run.RafterStays)
    Calculate(True)
    If start Is Nothing Then _output.AddItem(String.Format("The purlin run cannot be placed {0} mm from {1}.", run.Distance_mm, run.DistanceFromType))
  End Sub

  ''' <summary>
  ''' A new snow drift case in the open project, selected in the tree so that its inputs are edited
  ''' in the property view.
  ''' </summary>
  Public Sub AddSnowLoadCase()
    Dim snowCase As New SnowLoadCase(_project.SnowLoadCases)
    _project.SnowLoadCases.Add(snowCase)
    Calculate(False)
    For Each node As TreeNode In tvw.Nodes
      If node.Tag Is _project.SnowLoadCases Then tvw.SelectedNode = node.LastNode
    Next
  End Sub

  Public Sub RemoveSnowLoadCase(ByVal snowCase As SnowLoadCase)
    _project.SnowLoadCases.Remove(snowCase)
    Calculate(False)
  End Sub

  Private Function AskPath(ByVal dialog As FileDialog) As String
    dialog.Filter = "Projects (*.xml)|*.xml|All files (*.*)|*.*"
    If dialog.ShowDialog(Me) = DialogResult.OK Then Return dialog.FileName
    Return ""
  End Function

  Private Sub AddRecent()
    Dim header As New ProjectHeader
    With _project
      header.ProjectPath = .ProjectPath
      header.JobNumber = .JobNumber
      header.Title = .Title
      header.Structure = .Structure
      header.Engineer = .Engineer
      header.Client = .Client
      header.Notes = .Notes
      header.Created = .Created
      header.LastModified = .LastModified
    End With
    _projects.Add(header)
    _projects.Save(_projectsPath)
    FillRecent()
  End Sub

  Private Sub FillRecent()
    _recent.MenuItems.Clear()
    For index As Integer = 0 To _projects.Count - 1
      _recent.MenuItems.Add(_projects.ProjectPath(index), AddressOf RecentClick)
    Next
  End Sub

#End Region

#Region " Reports "

  Private ReadOnly _report As New ProjectReport

  Private Sub AddReportButtons()
    For Each command As String In New String() {"Report to Word", "Print", "Print Preview", "Page Setup"}
      tbr.Buttons.Add(command)
    Next
  End Sub

  Private Sub ReportButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tbr.ButtonClick
    Try
      Select Case e.Button.Text
        Case "Report to Word"
          Using dialog As New SaveFileDialog
            dialog.Filter = "Word documents (*.doc)|*.doc|All files (*.*)|*.*"
            If dialog.ShowDialog(Me) = DialogResult.OK Then ReportToWordDocument(dialog.FileName)
          End Using
        Case "Print" : NewReportOutput().ToPrinter()
        Case "Print Preview" : NewReportOutput().ToPrintPreview(Nothing)
        Case "Page Setup" : NewReportOutput().Setup()
      End Select
    Catch ex As Exception
      ReportError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The open project's report, saved as a Word document.
  ''' </summary>
  Public Sub ReportToWordDocument(ByVal fileName As String)
    _report.Project = _project
    _report.ToWordDocument(fileName)
  End Sub

  ''' <summary>
  ''' Printing, preview and page setup of the open project's report; the report keeps the page
  ''' settings from one command to the next, but each command starts from the standard print
  ''' controller, since Mono's print and preview dialogs leave theirs on the report.
  ''' </summary>
  Private Function NewReportOutput() As TallaTra.Reporting.ReportOutput
    _report.Project = _project
    _report.PrintController = New Printing.StandardPrintController
    Return New TallaTra.Reporting.ReportOutput With {.Report = _report}
  End Function

#End Region

#Region " Events that ask for the calculation "

  Private Sub SiteChanged() Handles _site.SiteSelectedChanged, _site.AfterGridReferenceChanged, _site.StartMonthChanged, _
      _site.BuildingOrientationUnknownChanged, _site.DurationChanged, _site.PostCodeChanged, _site.BuildingLifetimeChanged, _site.AnnualRiskChanged
    Calculate(False)
  End Sub

  Private Sub DesignDirtyChanged(ByVal sender As Object, ByVal e As Project.IsDesignDirtyChangedEventArgs)
    If sender Is _project AndAlso e.NewValue Then Calculate(False)
  End Sub

  Private Sub Edited()
    If Not _project Is Nothing Then _project.IsDesignDirty = True
  End Sub

  ''' <summary>
  ''' A wind-direction edit is checked and saved by the directions themselves; the errors they
  ''' find are shown and nothing is saved.
  ''' </summary>
  Private Sub GridCommitted(ByVal sender As Object, ByVal e As DataGridColumnCommittedEventArgs)
    If TypeOf CType(sender, DataGridColumnStyle).DataGridTableStyle.DataGrid.DataSource Is DataView Then
      Dim errorCount As Integer
      Dim errorText As String = ""
      _project.DynamicPressures.RoofDynamicPressureWindDirections.SaveData(errorCount, errorText)
      If errorCount <> 0 Then
        _output.AddItem(errorText)
        Return
      End If
    End If
    Edited()
  End Sub

#End Region

#Region " Status and messages "

  Private Sub ProjectStatusUpdate(ByVal sender As Object, ByVal e As Project.StatusUpdateEventArgs)
    ShowStatus(e.StatusText, e.ProgressValue, 1000)
  End Sub

  Private Sub FileStatusUpdate(ByVal statusText As String, ByVal statusProgress As Integer)
    ShowStatus(statusText, statusProgress, 100)
  End Sub

  Private Sub ShowStatus(ByVal text As String, ByVal value As Integer, ByVal maximum As Integer)
    stb.Text = text
    pbr.Maximum = maximum
    pbr.Value = Math.Min(value, maximum)
    stb.Update()
  End Sub

  Private Sub ReportError(ByVal ex As Exception)
    _output.AddItem(ex.Message)
    stb.Text = ex.Message
    tab.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' Each purlin whose section fails, and the selected section's restraint warning, in the Output tab.
  ''' </summary>
  Private Sub ReportPurlins()
    _output.Clear()
    For Each frame As BuildingDimensionsFrame In _project.BuildingDimensions.BuildingDimensionsFrames
      For Each bay As Bay In frame.BuildingBays.AlongTheBuildingBays
        For Each purlin As BayPurlin In bay.BayPurlins
          Dim name As String = String.Format("Frame {0}, bay {1}, purlin run {2}, {3}: ", frame.FrameNumber, bay.BayNumber, purlin.PurlinRunNumber, purlin.SelectedSectionName)
          If purlin.SectionFailed Then _output.AddItem(name & purlin.SectionCondition.ToString)
          Dim warning As String = purlin.SelectedSection.WarningMessage1(purlin.SelectedNumberOfRestraints, purlin.MaximumSpan_mm / 1000, purlin.CoverWidthOnSlope_mm / 1000, purlin.BaySlope_degrees)
          If warning <> "" Then _output.AddItem(name & warning)
        Next
      Next
    Next
  End Sub

#End Region

#Region " Portal transfer "

  Private _transfer As Links.Fastrak.PortalTransfer
  Private _transfers As Links.Fastrak.PortalTransfers
  Private _transfersPath As String
  Private _recentTransfers As ContextMenu
  Private Shared ReadOnly TransferSchema As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "PortalTransfer.xsd")

  Private Sub TransferButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tbr.ButtonClick
    Try
      Select Case e.Button.Text
        Case "Import Transfer" : ImportTransfer(AskPath(New OpenFileDialog))
        Case "Export Transfer" : ExportTransfer(AskPath(New SaveFileDialog))
      End Select
    Catch ex As Exception
      ReportError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The transfer read against the shipped schema, its progress in the status bar.
  ''' </summary>
  Private Function ReadTransfer(ByVal transferPath As String) As Links.Fastrak.PortalTransfer
    ReadTransfer = New Links.Fastrak.PortalTransfer
    AddHandler ReadTransfer.ImportStatusUpdate, Sub(text As String, value As Integer) ShowStatus(text, value, 1000)
    AddHandler ReadTransfer.ExportStatusUpdate, Sub(text As String, value As Integer) ShowStatus(text, value, 1000)
    ReadTransfer.Import(transferPath, TransferSchema)
  End Function

  ''' <summary>
  ''' A new shared project with the default load factors and combinations, built from the transfer
  ''' (which asks for the imported purlin settings); an abort message is shown with the project as
  ''' the copy left it. The transfer joins the recent-transfers list kept beside the recent projects.
  ''' </summary>
  Public Sub ImportTransfer(ByVal transferPath As String)
    If transferPath = "" Then Return
    Dim transfer As Links.Fastrak.PortalTransfer = ReadTransfer(transferPath)
    Dim imported As New Project
    Project.SharedInstance = imported
    imported.LoadFactors.SetDefaults()
    imported.LoadCombinations.SetDefaults()
    AddHandler transfer.RequestingImportedPurlinSettings, AddressOf AskPurlinSettings
    Dim message As String = transfer.CopyToProject(imported)
    _transfer = transfer
    ShowProject(imported)
    If message <> "" Then ReportError(New Exception(message))
    Dim header As New ProjectHeader
    transfer.CopyToProjectHeader(header)
    _transfers.Add(header)
    _transfers.Save(_transfersPath)
    FillTransfers()
  End Sub

  ''' <summary>
  ''' The recent transfers in the Import Transfer drop-down, as the recent projects in Recent's.
  ''' </summary>
  Private Sub FillTransfers()
    _recentTransfers.MenuItems.Clear()
    For index As Integer = 0 To _transfers.Count - 1
      _recentTransfers.MenuItems.Add(_transfers.PortalTransferPath(index), AddressOf RecentTransferClick)
    Next
  End Sub

  Private Sub RecentTransferClick(ByVal sender As Object, ByVal e As EventArgs)
    Try
      ImportTransfer(CType(sender, MenuItem).Text)
    Catch ex As Exception
      ReportError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The settings the transfer offers for its purlins, in a property view; closing it cancels the import.
  ''' </summary>
  Private Sub AskPurlinSettings(ByVal sender As Object, ByVal e As Links.Fastrak.RequestingImportedPurlinSettingsEventArgs)
    Using dialog As New Form
      Dim grid As New PropertyGrid
      Dim ok As New Button
      grid.Dock = DockStyle.Fill
      grid.SelectedObject = e
      ok.Text = "Import"
      ok.Dock = DockStyle.Bottom
      ok.DialogResult = DialogResult.OK
      dialog.Text = "Imported Purlin Settings"
      dialog.Controls.AddRange(New Control() {grid, ok})
      dialog.AcceptButton = ok
      e.Handled = dialog.ShowDialog(Me) = DialogResult.OK
    End Using
  End Sub

  ''' <summary>
  ''' The open project's designed purlins go into the transfer it was imported from, read afresh,
  ''' which is then written to the named file.
  ''' </summary>
  Public Sub ExportTransfer(ByVal transferPath As String)
    If transferPath = "" Then Return
    _transfer = ReadTransfer(_project.PortalTransferPath)
    _transfer.CopyFromProject(_project, "Solrorel Toolkit 5")
    _transfer.Export(transferPath)
    RefreshTree()
  End Sub

  ''' <summary>
  ''' The open transfer's parts, each shown through the adaptor named after its type; a section's
  ''' node shows its change control.
  ''' </summary>
  Private Sub AddTransferNodes()
    With _transfer
      Dim root As TreeNode = TransferNode(tvw.Nodes, "Portal Transfer", _transfer)
      Dim general As TreeNode = TransferNode(root.Nodes, "General", .General.ChangeControl)
      TransferNode(general.Nodes, "References", .General.ProjectReferences)
      Dim site As TreeNode = TransferNode(general.Nodes, "Site", .General.SiteDetails)
      TransferNodes(site, "Ground Levels", .General.SiteDetails.SiteGroundLevels)
      TransferNodes(site, "Building Gaps", .General.SiteDetails.BuildingGaps)
      TransferNode(general.Nodes, "Loads", .General.BuildingLoads)
      TransferNodes(TransferNode(general.Nodes, "Wind", .General.BasicWindData), "Directions", .General.BasicWindData.DirectionalData)
      TransferNode(general.Nodes, "Snow", .General.BasicSnowData)
      With .FrameGeometry
        Dim frames As TreeNode = TransferNode(root.Nodes, "Frame Geometry", .ChangeControl)
        TransferNodes(frames, "Grid Lines", .GridLineList)
        TransferNodes(frames, "Columns", .ColumnList)
        TransferNodes(frames, "Rafters", .RafterList)
        TransferNodes(frames, "Gable Posts", .GablePostList)
        TransferNodes(frames, "Parapets", .ParapetList)
        TransferNodes(frames, "Canopies", .CanopyList)
        TransferNodes(frames, "Hip Rakers", .HipRakerList)
        TransferNodes(frames, "Jack Rafters", .JackRafterList)
      End With
      Dim restraints As TreeNode = TransferNode(root.Nodes, "Restraints", .RestraintList.ChangeControl)
      For Each list As Links.Fastrak.MemberRestraintList In .RestraintList
        TransferNodes(TransferNode(restraints.Nodes, "On " & list.ParentMemberId, list), "Restraints", list.Restraints)
      Next
      Dim purlins As TreeNode = TransferNode(root.Nodes, "Purlins", .PurlinList.ChangeControl)
      For Each list As Links.Fastrak.MemberPurlinList In .PurlinList
        TransferNodes(TransferNode(purlins.Nodes, "On " & list.ParentMemberId, list), "Purlins", list.Purlins)
      Next
      Dim rails As TreeNode = TransferNode(root.Nodes, "Rails", .RailList.ChangeControl)
      For Each list As Links.Fastrak.MemberRailList In .RailList
        TransferNodes(TransferNode(rails.Nodes, "On " & list.ParentMemberId, list), "Rails", list.Rails)
      Next
      Dim beams As TreeNode = TransferNode(root.Nodes, "Eaves Beams", .EavesBeamList.ChangeControl)
      For Each list As Links.Fastrak.MemberBeamList In .EavesBeamList
        TransferNodes(TransferNode(beams.Nodes, "On " & list.ParentMemberId, list), "Eaves Beams", list.EavesBeams)
      Next
    End With
  End Sub

  Private Function TransferNode(ByVal nodes As TreeNodeCollection, ByVal text As String, ByVal part As Object) As TreeNode
    Return Node(nodes, text, Activator.CreateInstance(part.GetType.Assembly.GetType(part.GetType.FullName & "UIAdaptor"), part))
  End Function

  Private Sub TransferNodes(ByVal parent As TreeNode, ByVal text As String, ByVal parts As IEnumerable)
    Dim list As TreeNode = Node(parent.Nodes, text, Nothing)
    For Each part As Object In parts
      TransferNode(list.Nodes, TypeName(part) & " " & (list.Nodes.Count + 1), part)
    Next
  End Sub

#End Region

#Region " Tree and views "

  Private Sub ShowProject(ByVal openProject As Project)
    If Not openProject Is _project Then
      For i As Integer = pnl.Controls.Count - 1 To 0 Step -1
        pnl.Controls(i).Dispose()
      Next
    End If
    _project = openProject
    _site = _project.Site
    Me.Text = "Solrorel Toolkit 5 - " & If(_project.ProjectPath = "", "New Project", _project.ProjectPath)
    RefreshTree()
    DrawProject()
  End Sub

  Private Function Node(ByVal nodes As TreeNodeCollection, ByVal text As String, ByVal item As Object) As TreeNode
    Node = nodes.Add(text)
    Node.Tag = item
  End Function

  ''' <summary>
  ''' Rebuilds the tree from the open project and the catalogue, keeping the selected node's path
  ''' selected; a panel that showed the node's item shows the re-selected node's item, where that
  ''' is another object.
  ''' </summary>
  Private Sub RefreshTree()
    Dim selectedPath As String = ""
    If Not tvw.SelectedNode Is Nothing Then selectedPath = tvw.SelectedNode.FullPath
    Dim follows As Boolean = selectedPath <> "" AndAlso tvw.SelectedNode.Tag Is _shown
    RemoveHandler tvw.AfterSelect, AddressOf tvw_AfterSelect
    tvw.BeginUpdate()
    tvw.Nodes.Clear()
    If Not _project Is Nothing Then
      With _project
        Node(tvw.Nodes, "Project Details", _project)
        Dim building As TreeNode = Node(tvw.Nodes, "Building Dimensions", .BuildingDimensions)
        For Each frame As BuildingDimensionsFrame In .BuildingDimensions.BuildingDimensionsFrames
          Dim bays As TreeNode = Node(Node(building.Nodes, "Frame " & frame.FrameNumber, frame).Nodes, "Bays", frame.BuildingBays)
          For Each bay As Bay In frame.BuildingBays.AlongTheBuildingBays
            Node(bays.Nodes, "Bay " & bay.BayNumber, bay)
          Next
        Next
        Node(tvw.Nodes, "Site", .Site)
        Node(Node(tvw.Nodes, "Dynamic Pressures", .DynamicPressures).Nodes, "Wind Directions", .DynamicPressures.RoofDynamicPressureWindDirections)
        Dim external As TreeNode = Node(tvw.Nodes, "External Pressure Coefficients", .ExternalPressureCoefficients)
        For Each frame As ExternalPressureCoefficientFrame In .ExternalPressureCoefficients.RoofExternalPressureCoefficientFrames
          Dim frameNode As TreeNode = Node(external.Nodes, "Frame " & frame.FrameNumber, frame)
          For Each face As ExternalPressureCoefficientFace In frame.ExternalPressureCoefficientFaces
            Node(frameNode.Nodes, face.Face.ToString, face.ExternalPressureCoefficientZones)
          Next
        Next
        Dim internal As TreeNode = Node(tvw.Nodes, "Internal Pressure Coefficients", .InternalPressureCoefficients)
        For Each frame As InternalPressureCoefficientFrame In .InternalPressureCoefficients.InternalPressureCoefficientFrames
          Dim frameNode As TreeNode = Node(internal.Nodes, "Frame " & frame.FrameNumber, frame)
          For Each face As InternalPressureCoefficientFace In frame.InternalPressureCoefficientFaces
            Node(frameNode.Nodes, face.Face.ToString, face.InternalPressureCoefficientValues)
          Next
        Next
        Dim overall As TreeNode = Node(tvw.Nodes, "Overall Applied Wind Loads", .OverallAppliedWindLoads)
        For Each frame As OverallAppliedWindLoadFrame In .OverallAppliedWindLoads.RoofOverallAppliedWindLoadFrames
          Dim frameNode As TreeNode = Node(overall.Nodes, "Frame " & frame.FrameNumber, frame)
          For Each face As OverallAppliedWindLoadFace In frame.OverallAppliedWindLoadFaces
            Node(frameNode.Nodes, face.Face.ToString, face.OverallAppliedWindLoadZones)
          Next
        Next
        Dim snow As TreeNode = Node(tvw.Nodes, "Snow Load Cases", .SnowLoadCases)
        For Each snowCase As SnowLoadCase In .SnowLoadCases
          Node(snow.Nodes, "Case " & (snow.Nodes.Count + 1), snowCase)
        Next
        Node(tvw.Nodes, "Load Factors", .LoadFactors)
        Dim combinations As TreeNode = Node(tvw.Nodes, "Load Combinations", .LoadCombinations)
        For Each combination As LoadCombination In .LoadCombinations
          Node(combinations.Nodes, "Combination " & combination.LoadCombinationNumber, combination.LoadCombinationFactors)
        Next
        Node(tvw.Nodes, "General Loads", .GeneralLoads)
        Dim runs As TreeNode = Node(tvw.Nodes, "Purlin Runs", Nothing)
        For Each frame As BuildingDimensionsFrame In .BuildingDimensions.BuildingDimensionsFrames
          For Each bay As Bay In frame.BuildingBays.AlongTheBuildingBays
            For Each purlin As BayPurlin In bay.BayPurlins
              Dim runText As String = String.Format("Frame {0}, Run {1}", frame.FrameNumber, purlin.PurlinRunNumber)
              Dim run As TreeNode = Nothing
              For Each existing As TreeNode In runs.Nodes
                If existing.Text = runText Then run = existing
              Next
              If run Is Nothing Then run = Node(runs.Nodes, runText, Nothing)
              Node(run.Nodes, "Bay " & bay.BayNumber, purlin)
            Next
          Next
        Next
      End With
    End If
    If Not _transfer Is Nothing Then AddTransferNodes()
    Dim catalogue As Sections.Sections = Sections.Sections.SharedInstance
    Dim catalogueNode As TreeNode = Node(tvw.Nodes, "Section Catalogue", New SectionsUIAdaptor(catalogue))
    AddSections(catalogueNode, "Multibeam Sections", New MultibeamSectionsUIAdaptor(catalogue.MultibeamSections), catalogue.MultibeamSections, GetType(MultibeamSectionUIAdaptor))
    AddSections(catalogueNode, "Universal Beam Sections", New UniversalBeamSectionsUIAdaptor(catalogue.UniversalBeamSections), catalogue.UniversalBeamSections, GetType(UniversalBeamSectionUIAdaptor))
    AddSections(catalogueNode, "Universal Column Sections", New UniversalColumnSectionsUIAdaptor(catalogue.UniversalColumnSections), catalogue.UniversalColumnSections, GetType(UniversalColumnSectionUIAdaptor))
    AddSections(catalogueNode, "Eaves Beam Sections", New EavesBeamSectionsUIAdaptor(catalogue.EavesBeamSections), catalogue.EavesBeamSections, GetType(EavesBeamSectionUIAdaptor))
    AddSections(catalogueNode, "Multichannel Sections", New MultichannelSectionsUIAdaptor(catalogue.MultichannelSections), catalogue.MultichannelSections, GetType(MultichannelSectionUIAdaptor))
    tvw.EndUpdate()
    Dim nodes As TreeNodeCollection = tvw.Nodes
    For Each part As String In selectedPath.Split(tvw.PathSeparator)
      For Each candidate As TreeNode In nodes
        If candidate.Text = part Then
          tvw.SelectedNode = candidate
          nodes = candidate.Nodes
          Exit For
        End If
      Next
    Next
    Dim reselected As Object = If(tvw.SelectedNode Is Nothing, Nothing, tvw.SelectedNode.Tag)
    If follows AndAlso Not reselected Is _shown Then ShowItem(reselected)
    AddHandler tvw.AfterSelect, AddressOf tvw_AfterSelect
  End Sub

  Private Sub AddSections(ByVal catalogueNode As TreeNode, ByVal text As String, ByVal listAdaptor As Object, ByVal sections As IEnumerable, ByVal adaptorType As Type)
    Dim listNode As TreeNode = Node(catalogueNode.Nodes, text, listAdaptor)
    For Each section As Object In sections
      Node(listNode.Nodes, section.SectionReference, Activator.CreateInstance(adaptorType, section))
    Next
  End Sub

  Private Sub tvw_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
    ShowItem(e.Node.Tag)
    Dim drawn As GraphicObject = _plan.FindVisibleObjectWithTag(e.Node.Tag)
    If Not drawn Is Nothing AndAlso Not drawn.Selected Then _plan.SelectedObject = drawn
  End Sub

  ''' <summary>
  ''' A bound list is shown in a grid, anything else in a property view; edits mark the design dirty.
  ''' </summary>
  Private Sub ShowItem(ByVal item As Object)
    _shown = item
    If TypeOf item Is DynamicPressureWindDirections Then item = CType(item, DynamicPressureWindDirections).DataView()
    If TypeOf item Is BayPurlin Then item = New BayPurlinUIAdaptor(CType(item, BayPurlin))
    If TypeOf item Is ITypedList Then
      Dim view As New ChildFormBase
      view.Controls.Add(NewGrid(CType(item, ITypedList)))
      view.Show(pnl)
    Else
      Dim view As New PropertyView
      view.SelectedObject = item
      AddHandler CType(view.Controls("pgr"), PropertyGrid).PropertyValueChanged, AddressOf Edited
      view.Show(pnl)
    End If
  End Sub

  ''' <summary>
  ''' One column per item property: read-only values as labels, choices (enums, flags and the load
  ''' factor a combination factor refers to) in a drop-down, text as text and numbers as numbers.
  ''' Lists and parent links are left out.
  ''' </summary>
  Private Function NewGrid(ByVal list As ITypedList) As DataGrid
    Dim grid As New DataGrid
    Dim style As New DataGridTableStyle
    style.MappingName = list.GetListName(Nothing)
    For Each pd As PropertyDescriptor In list.GetItemProperties(Nothing)
      If pd.PropertyType Is GetType(Object) OrElse GetType(IList).IsAssignableFrom(pd.PropertyType) Then Continue For
      Dim column As DataGridColumnStyle
      If pd.IsReadOnly OrElse pd.Name = "PropertyName" OrElse (TypeOf list Is DataView AndAlso Not CType(list, DataView).AllowEdit) Then
        column = New DataGridLabelColumn
      ElseIf pd.Name = "LoadFactorReference" OrElse pd.Converter.GetStandardValuesSupported Then
        Dim combo As New DataGridComboBoxColumn
        If pd.Name = "LoadFactorReference" Then
          For Each factor As LoadFactor In _project.LoadFactors
            combo.ComboBox.Items.Add(factor.Reference)
          Next
        Else
          For Each value As Object In pd.Converter.GetStandardValues
            combo.ComboBox.Items.Add(value)
          Next
        End If
        AddHandler combo.DataGridColumnCommittedEvent, AddressOf GridCommitted
        column = combo
      ElseIf pd.PropertyType Is GetType(String) AndAlso Not TypeOf list Is DataView Then
        column = New DataGridTextBoxColumn
      Else
        Dim numeric As New DataGridNumericTextBoxColumn
        numeric.NumericTextBox.FormatString = "0.000"
        AddHandler numeric.DataGridColumnCommittedEvent, AddressOf GridCommitted
        column = numeric
      End If
      column.MappingName = pd.Name
      column.HeaderText = pd.DisplayName
      style.GridColumnStyles.Add(column)
    Next
    grid.TableStyles.Add(style)
    grid.Dock = DockStyle.Fill
    grid.DataSource = list
    Return grid
  End Function

#End Region

#Region " Design views "

  Private Function AddDesignView(ByVal text As String) As DesignView
    Dim page As New TabPage(text)
    tab.TabPages.Add(page)
    AddDesignView = New DesignView
    AddDesignView.Dock = DockStyle.Fill
    AddDesignView.MouseFocus = True
    page.Controls.Add(AddDesignView)
  End Function

  ''' <summary>
  ''' The open project drawn afresh, the plan's selection kept: the roof plan with its bays, the
  ''' snow drifts and the purlins in the plan; the frames in elevation, each with its first bay's
  ''' columns and rafters and its purlin runs in section. Model points reach the plan
  ''' through the plan transform, with the outer corner of faces 3 and 4 on the bay graphic's lower
  ''' left plan corner, which it draws one scaling factor (the longer face over 50) below the top.
  ''' </summary>
  Private Sub DrawProject()
    Dim selected As New ArrayList
    For Each drawn As GraphicObject In _plan.SelectedObjects
      selected.Add(drawn.Tag)
    Next
    _plan.SelectedObjects.Clear()
    _plan.DeleteAllObjects(False)
    _frames.SelectedObjects.Clear()
    _frames.DeleteAllObjects(False)
    With _project.BuildingDimensions
      Dim along As New Generic.List(Of Single)
      Dim across As New Generic.List(Of Single)
      For Each bay As Bay In .BuildingBays.AlongTheBuildingBays
        along.Add(bay.BaySize_mm)
      Next
      For Each bay As Bay In .BuildingBays.AcrossTheBuildingBays
        across.Add(bay.BaySize_mm)
      Next
      Dim plan As New BayGraphic(along.Count, .LengthOfFaces2And4_mm / Math.Max(1, across.Count), across.ToArray, across.Count, .LengthOfFaces1And3_mm / Math.Max(1, along.Count), along.ToArray, _
        .LengthOfFaces1And3_mm, .LengthOfFaces2And4_mm, .RoofPitch_degrees, .Face1RoofPitch_degrees, .Face3RoofPitch_degrees, .WallHeight_mm, .ApexHeight_mm, .RoofType, .HippedRoofPitch_degrees)
      _planLeft = .OffsetFromFace4_mm
      _planHeight = Math.Max(1, Math.Max(.LengthOfFaces1And3_mm, .LengthOfFaces2And4_mm) / 50) + .LengthOfFaces2And4_mm - .OffsetFromFace3_mm
      AddGraphic(_plan, plan, .BuildingBays, False)
      Bound(_plan, New Rectangle(Point.Empty, plan.Size))
      For Each snowCase As SnowLoadCase In _project.SnowLoadCases
        AddGraphic(_plan, New SnowDriftPlanGraphic(New TallaTra.Drawing.Point3DR, snowCase.Drift1_PlanPolygon.ToPolygon2DF_OnScreenPlan(_planHeight, _planLeft, 0), 1), snowCase, False)
        If snowCase.Drift2Applicable Then AddGraphic(_plan, New SnowDriftPlanGraphic(New TallaTra.Drawing.Point3DR, snowCase.Drift2_PlanPolygon.ToPolygon2DF_OnScreenPlan(_planHeight, _planLeft, 0), 2), snowCase, False)
      Next
      AddGraphic(_frames, New NumberOfFramesGraphic(.WallHeight_mm, .LengthOfFaces1And3_mm, .LengthOfFaces2And4_mm / .NumberOfFrames, .NumberOfFrames, .RoofType, .RoofPitch_degrees, _
        .Face1RoofPitch_degrees, .Face3RoofPitch_degrees, .ApexHeight_mm, .ApexHeight_mm), _project.BuildingDimensions, False)
      Bound(_frames, New Rectangle(0, 0, .LengthOfFaces2And4_mm + 30, .ApexHeight_mm + 20))
      For Each frame As BuildingDimensionsFrame In .BuildingDimensionsFrames
        For Each bay As Bay In frame.BuildingBays.AlongTheBuildingBays
          ' Seen along the building, the later bays' columns and rafters stand behind the first bay's.
          For Each support As BaySupport In bay.BaySupports
            If bay.Index = 0 AndAlso (support.ExcludeFrom And BaySupport.ExcludeFromTypes.AlongView) = 0 AndAlso support.SupportType <= BaySupport.SupportTypes.Rafter Then AddGraphic(_frames, Member(support), _project.BuildingDimensions, False)
          Next
          For Each purlin As BayPurlin In bay.BayPurlins
            Dim drawn As New PurlinPlanGraphic(purlin.StartCoordinates_mm.ToPoint3DR_OnScreenPlan(_planHeight, _planLeft, 0), purlin.EndCoordinates_mm.ToPoint3DR_OnScreenPlan(_planHeight, _planLeft, 0))
            drawn.SetSectionStatusDetails(purlin.SectionFailed, purlin.CoverZoneOnPlanToPolygon2DF.ToPolygon2DF_OnScreenPlan(_planHeight, _planLeft, 0))
            drawn.FlangeWidth_mm = purlin.SelectedSection.FlangeWidth_mm
            drawn.SectionName = purlin.SelectedSectionName
            drawn.ViewPurlinCoverZone = True
            AddGraphic(_plan, drawn, purlin, True)
            If purlin Is purlin.StartPurlin Then AddGraphic(_frames, PurlinSection(purlin), purlin, False)
          Next
        Next
      Next
    End With
    For Each tag As Object In selected
      Dim drawn As GraphicObject = _plan.FindVisibleObjectWithTag(tag)
      If Not drawn Is Nothing Then
        drawn.Selected = True
        _plan.SelectedObjects.Add(drawn)
      End If
    Next
  End Sub

  ''' <summary>
  ''' A model point in the Frames view, which shows the building's width across and its height up
  ''' (the along view): the outer face 3 at the frames outline's left, the ground at the apex height.
  ''' </summary>
  Private Function FramesPoint(ByVal point As TallaTra.Drawing.Point3DR) As TallaTra.Drawing.Point3DR
    With _project.BuildingDimensions
      Return point.ToPoint3DR_OnScreenAlong(.ApexHeight_mm, .OffsetFromFace3_mm, 0)
    End With
  End Function

  ''' <summary>
  ''' A frame's rafter, or column seen along its web (its orientation 0 or 180 in the along view), in
  ''' the Frames view with the building's section for it.
  ''' </summary>
  Private Function Member(ByVal support As BaySupport) As GraphicObject
    Dim start As TallaTra.Drawing.Point3DR = FramesPoint(support.StartCoordinates_mm)
    Dim [end] As TallaTra.Drawing.Point3DR = FramesPoint(support.EndCoordinates_mm)
    Dim section As UniversalSection
    With _project.BuildingDimensions
      section = If(support.SupportType = BaySupport.SupportTypes.Rafter, .RoofRafterSection, If(support.SectionName = .OuterWallColumnSectionName, .OuterWallColumnSection, .InnerWallColumnSection))
    End With
    With section
      If support.SupportType = BaySupport.SupportTypes.Rafter Then Return New UniversalBeamAcrossGraphic(start, [end], .SectionDepth_mm, .FlangeWidth_mm, .FlangeThickness_mm, .WebThickness_mm, .RootRadius_mm, 0, 0, 0, 0)
      Return New UniversalColumnAlongGraphic(start, [end], .SectionDepth_mm, .FlangeWidth_mm, .FlangeThickness_mm, .WebThickness_mm, .RootRadius_mm, support.Orientation_Degrees)
    End With
  End Function

  ''' <summary>
  ''' A purlin run's section in the Frames view, on the rafter at its place and slope, red where its
  ''' section failed, with its distance from the eaves (on the slope) as the dimension.
  ''' </summary>
  Private Function PurlinSection(ByVal purlin As BayPurlin) As PurlinElevationGraphic
    With purlin.SelectedSection
      Return New PurlinElevationGraphic(FramesPoint(purlin.StartCoordinates_mm), FramesPoint(purlin.EndCoordinates_mm), .SectionDepth_mm, .FlangeWidth_mm, .MiddleWebHeight_mm, _
        .OverallGaugeThickness_mm, .LipWidth_mm, .LipHeight_mm, .WebArcRadiusOuter_mm, .WebArcRadiusInner_mm, .FlangeArcRadiusOuter_mm, .FlangeArcRadiusInner_mm, .WebIndent_mm, _
        .OuterWebHeight_mm, purlin.BackOfWebOnLeft, True, True, Format(purlin.DistanceFromEavesOnSlope_mm, "0"), purlin.SectionFailed, purlin.AlongElevationRotation_degrees)
    End With
  End Function

  ''' <summary>
  ''' A drawing of other bounds is fitted to its view; a redraw at the same bounds keeps the zoom.
  ''' </summary>
  Private Sub Bound(ByVal view As DesignView, ByVal bounds As Rectangle)
    If view.SurfaceBounds = bounds Then Return
    view.SurfaceBounds = bounds
    view.SurfaceVisible = True
    view.ZoomAll()
  End Sub

  ''' <summary>
  ''' Only purlins move and are deleted with the view, since only their project objects can be.
  ''' </summary>
  Private Sub AddGraphic(ByVal view As DesignView, ByVal drawn As GraphicObject, ByVal tag As Object, ByVal purlin As Boolean)
    drawn.Tag = tag
    drawn.AllowRotation = False
    drawn.AllowMove = purlin
    drawn.AllowDelete = purlin
    view.DrawingObjects.Add(drawn)
  End Sub

  Private Sub DesignSelected(ByVal sender As Object, ByVal e As SelectionsChangedEventArgs) Handles _plan.SelectionsChanged, _frames.SelectionsChanged
    If e.SelectedObjects.Count = 1 Then ShowItem(e.SelectedObjects(0).Tag)
  End Sub

  Private Sub DesignStatus(ByVal sender As Object, ByVal e As StatusUpdateEventArgs) Handles _plan.StatusUpdate, _frames.StatusUpdate
    stb.Text = e.Message
  End Sub

  ''' <summary>
  ''' A purlin keeps to its run's line along the building: it moves across only.
  ''' </summary>
  Private Sub PurlinMoving(ByVal sender As Object, ByRef e As ObjectMovingEventArgs) Handles _plan.ObjectMoving
    e.DragX = e.SelectedObject.Position.X
  End Sub

  ''' <summary>
  ''' A moved purlin places its run at the new distance across the plan, and the design follows. A
  ''' drag is written back when the mouse is let go, a key move at once.
  ''' </summary>
  Private Sub PurlinsMoved(ByVal sender As Object, ByRef e As ObjectsMovedEventArgs) Handles _plan.ObjectsMoved
    If Control.MouseButtons = MouseButtons.None Then MovePurlins(e.SelectedObjects)
  End Sub

  Private Sub PurlinsDragged(ByVal sender As Object, ByRef e As MoveCompleteEventArgs) Handles _plan.MoveComplete
    MovePurlins(e.SelectedObjects)
  End Sub

  Private Sub MovePurlins(ByVal moved As GraphicObjects)
    For Each drawn As GraphicObject In moved
      If TypeOf drawn.Tag Is BayPurlin Then CType(drawn.Tag, BayPurlin).UpdatePurlinRun_PositionFromY(TallaTra.Drawing.Point3DR.FromPoint_OnScreenPlan(drawn.Position, _planHeight, _planLeft, 0).Y)
    Next
    Calculate(False)
  End Sub

  ''' <summary>
  ''' The view tells of a deletion only by clearing its selection while the deleted purlin is still
  ''' in it; that purlin's run is taken out of its bays.
  ''' </summary>
  Private Sub PurlinDeleting(ByVal sender As Object, ByVal e As SelectionChangingEventArgs) Handles _plan.SelectionChanging
    Dim deleted As GraphicObject = _plan.SelectedObject
    If Not e.SelectedObject Is Nothing OrElse deleted Is Nothing OrElse _plan.DrawingObjects.Contains(deleted) Then Return
    Dim run As BayPurlin = CType(deleted.Tag, BayPurlin)
    For Each bay As Bay In run.ParentBays
      For Each purlin As BayPurlin In bay.BayPurlins
        If purlin.StartBayIndex = run.StartBayIndex AndAlso purlin.StartPurlinID = run.StartPurlinID Then
          bay.BayPurlins.Remove(purlin)
          Exit For
        End If
      Next
    Next
    Calculate(False)
  End Sub

  Private Sub ExportDrawing()
    Dim dialog As New SaveFileDialog
    dialog.Filter = "PNG images (*.png)|*.png"
    If dialog.ShowDialog(Me) = DialogResult.OK Then _plan.ExportAsImage().Save(dialog.FileName, Imaging.ImageFormat.Png)
  End Sub

#End Region

End Class
