' Holds one project's descriptive text fields, ten section objects, and a shared instance that
' Load replaces. Load first rewrites legacy element names in the file on disk. It then
' deserializes the file with XmlSerializer, refreshes every frame, bay and purlin, and pushes the
' general loads down to all purlins. Save stamps the dates and serializes the object back.
' UpdateBayPurlins walks the same frame, bay and purlin tree to choose or recheck purlin sections,
' reporting progress through shared events on a 0 to 1000 scale. CopyTo and CompareTo work by
' reflection over properties matched by position.
Option Explicit On
Option Strict On
Option Infer Off
Imports TallaTra.Solrorel.Sections

Public NotInheritable Class Project
  Implements IComparable

  ' Define events to report back to the controller (if using)
  Shared Event IsDesignDirtyChanged(ByVal sender As Object, ByVal e As IsDesignDirtyChangedEventArgs)
  ''' <summary>Event args template for Project.IsDesignDirtyChanged events.</summary>
  Public Class IsDesignDirtyChangedEventArgs
    Inherits EventArgs

    Public Property OldValue As Boolean
    Public Property NewValue As Boolean

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Captures the flag value before and after a change so handlers can tell the direction, e.g.
    ''' (False, True) when a design first becomes dirty.
    ''' </summary>
    Public Sub New(ByVal oldValue As Boolean, ByVal newValue As Boolean)
      MyClass.New()

      Me.OldValue = oldValue
      Me.NewValue = newValue
    End Sub
  End Class

  ''' <summary>
  ''' These events, like IsDesignDirtyChanged, are Shared: handlers attach once to the class and
  ''' hear every Project instance, and where a sender argument exists it identifies which instance
  ''' raised it.
  ''' </summary>
  Public Shared Event LoadStatusUpdate(ByVal statusText As String, ByVal statusProgress As Integer)
  Public Shared Event StatusUpdate(ByVal sender As Object, ByVal e As StatusUpdateEventArgs)
  Public Shared Event SaveStatusUpdate(ByVal statusText As String, ByVal statusProgress As Integer)

  ' Define a public event argument object to pass the values back to the controller
  Public Class StatusUpdateEventArgs
    Inherits EventArgs

    Public Property StatusText As String
    Public Property ProgressValue As Integer

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal statusText As String, ByVal progressValue As Integer)
      MyClass.New()

      Me.StatusText = statusText
      Me.ProgressValue = progressValue
    End Sub
  End Class

  ''' <summary>
  ''' Raises the shared StatusUpdate with this instance as sender; UpdateBayPurlins is the caller in
  ''' this class.
  ''' </summary>
  Protected Sub OnStatusUpdate(ByVal e As StatusUpdateEventArgs)
    RaiseEvent StatusUpdate(Me, e)
  End Sub

  Protected Sub OnIsDesignDirtyChanged(ByVal e As IsDesignDirtyChangedEventArgs)
    RaiseEvent IsDesignDirtyChanged(Me, e)
  End Sub

  ''' <summary>
  ''' Full scale of StatusUpdate progress: UpdateBayPurlins divides it among frames, bays and
  ''' purlins and sends it unchanged in its final event.
  ''' </summary>
  Private Const _statusMaximum As Integer = 1000

  Public Enum Faces As Integer
    Face1 = 0
    Face2 = 1
    Face3 = 2
    Face4 = 3
  End Enum

  Private Shared _sharedInstance As Project
  ''' <summary>
  ''' Plain access to the shared project; unlike GetSharedInstance it can return Nothing and can be
  ''' set to Nothing.
  ''' </summary>
  Public Shared Property SharedInstance As Project
    Get
      Return _sharedInstance
    End Get
    Set(ByVal value As Project)
      _sharedInstance = value
    End Set
  End Property

  ''' <summary>
  ''' Creates a blank Project on first read when none is set, so callers get an instance without
  ''' loading a file; Load later replaces it.
  ''' </summary>
  Public Shared ReadOnly Property GetSharedInstance As Project
    Get
      If _sharedInstance Is Nothing Then
        _sharedInstance = New Project
      End If
      Return _sharedInstance
    End Get
  End Property

  Private _projectPath As String = ""
  Public Property ProjectPath As String
    Get
      Return _projectPath
    End Get
    Set(ByVal value As String)
      _projectPath = value
    End Set
  End Property

  Private _portalTransferPath As String = ""
  Public Property PortalTransferPath As String
    Get
      Return _portalTransferPath
    End Get
    Set(ByVal value As String)
      _portalTransferPath = value
    End Set
  End Property

  ''' <summary>
  ''' Plain flag with no event, unlike IsDesignDirty; the JobNumber setter marks it through the
  ''' field rather than this property.
  ''' </summary>
  Private _dirty As Boolean = False
  Public Property Dirty As Boolean
    Get
      Return _dirty
    End Get
    Set(ByVal value As Boolean)
      _dirty = value
    End Set
  End Property


  Private _jobNumber As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Job Number added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Job Number</value>
  ''' <returns>String containing the Job Number of the Project.</returns>
  Public Property JobNumber() As String
    Get
      Return _jobNumber
    End Get
    Set(ByVal value As String)
      ' Set the property and update the Dirty flag appropriately
      If value <> _jobNumber Then
        _jobNumber = value
        _dirty = True
      End If
    End Set
  End Property

  Private _title As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Title added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Title</value>
  ''' <returns>String containing the Title of the Project.</returns>
  Public Property Title As String
    Get
      Return _title
    End Get
    Set(ByVal value As String)
      _title = value
    End Set
  End Property

  Private _structure As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Structure added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Structure</value>
  ''' <returns>String containing the Structure of the Project.</returns>
  Public Property [Structure] As String
    Get
      Return _structure
    End Get
    Set(ByVal value As String)
      _structure = value
    End Set
  End Property

  Private _engineer As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Engineer added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Engineer</value>
  ''' <returns>String containing the Engineer of the Project.</returns>
  Public Property Engineer As String
    Get
      Return _engineer
    End Get
    Set(ByVal value As String)
      _engineer = value
    End Set
  End Property

  Private _client As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Client added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Client</value>
  ''' <returns>String containing the Client of the Project.</returns>
  Public Property Client As String
    Get
      Return _client
    End Get
    Set(ByVal value As String)
      _client = value
    End Set
  End Property

  Private _notes As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Notes added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Notes</value>
  ''' <returns>String containing the Notes of the Project.</returns>
  Public Property Notes As String
    Get
      Return _notes
    End Get
    Set(ByVal value As String)
      _notes = value
    End Set
  End Property

  ''' <summary>
  ''' Nothing here gives Date's default value, which Save treats as never saved and replaces with
  ''' the current time.
  ''' </summary>
  Private _created As Date = Nothing
  Public Property Created() As Date
    Get
      Return _created
    End Get
    Set(ByVal value As Date)
      _created = value
    End Set
  End Property

  Private _lastModified As Date = Nothing
  Public Property LastModified() As Date
    Get
      Return _lastModified
    End Get
    Set(ByVal value As Date)
      _lastModified = value
    End Set
  End Property

  Private _buildingDimensions As BuildingDimensions
  Public Property BuildingDimensions() As BuildingDimensions
    Get
      Return _buildingDimensions
    End Get
    Set(ByVal value As BuildingDimensions)
      ' Sets the section's back-reference before storing it; passing Nothing throws a
      ' NullReferenceException at this line, so a section can be replaced but not cleared. The
      ' other section setters below follow the same rule.
      value.Parent = Me
      _buildingDimensions = value
    End Set
  End Property

  Private _site As Site
  Public Property Site() As Site
    Get
      Return _site
    End Get
    Set(ByVal value As Site)
      value.Parent = Me
      _site = value
    End Set
  End Property

  Private _dynamicPressures As DynamicPressures
  Public Property DynamicPressures() As DynamicPressures
    Get
      Return _dynamicPressures
    End Get
    Set(ByVal value As DynamicPressures)
      value.Parent = Me
      _dynamicPressures = value
    End Set
  End Property

  Private _externalPressureCoefficients As ExternalPressureCoefficients
  Public Property ExternalPressureCoefficients() As ExternalPressureCoefficients
    Get
      Return _externalPressureCoefficients
    End Get
    Set(ByVal value As ExternalPressureCoefficients)
      value.Parent = Me
      _externalPressureCoefficients = value
    End Set
  End Property

  Private _internalPressureCoefficients As InternalPressureCoefficients
  Public Property InternalPressureCoefficients() As InternalPressureCoefficients
    Get
      Return _internalPressureCoefficients
    End Get
    Set(ByVal value As InternalPressureCoefficients)
      value.Parent = Me
      _internalPressureCoefficients = value
    End Set
  End Property

  Private _overallAppliedWindLoads As OverallAppliedWindLoads
  Public Property OverallAppliedWindLoads() As OverallAppliedWindLoads
    Get
      Return _overallAppliedWindLoads
    End Get
    Set(ByVal value As OverallAppliedWindLoads)
      value.Parent = Me
      _overallAppliedWindLoads = value
    End Set
  End Property

  Private _loadFactors As LoadFactors
  Public Property LoadFactors() As LoadFactors
    Get
      Return _loadFactors
    End Get
    Set(ByVal value As LoadFactors)
      value.Parent = Me
      _loadFactors = value
    End Set
  End Property

  Private _loadCombinations As LoadCombinations
  Public Property LoadCombinations() As LoadCombinations
    Get
      Return _loadCombinations
    End Get
    Set(ByVal value As LoadCombinations)
      value.Parent = Me
      _loadCombinations = value
    End Set
  End Property

  Private _generalLoads As GeneralLoads
  Public Property GeneralLoads() As GeneralLoads
    Get
      Return _generalLoads
    End Get
    Set(ByVal value As GeneralLoads)
      ' GeneralLoads.Parent is marked XmlIgnore, so it is never written to the file; this setter
      ' is where the link to the owning project is made.
      value.Parent = Me
      _generalLoads = value
    End Set
  End Property

  Private _snowLoadCases As SnowLoadCases
  Public Property SnowLoadCases() As SnowLoadCases
    Get
      Return _snowLoadCases
    End Get
    Set(ByVal value As SnowLoadCases)
      value.Parent = Me
      _snowLoadCases = value
    End Set
  End Property

  Private _isDesignDirty As Boolean = False
  Public Property IsDesignDirty() As Boolean
    Get
      Return _isDesignDirty
    End Get
    Set(ByVal value As Boolean)
      ' Only a real change raises IsDesignDirtyChanged: setting True twice raises one event
      ' carrying (False, True), and the field is updated before handlers run so they read the new
      ' value.
      If value <> _isDesignDirty Then
        Dim oldValue As Boolean = _isDesignDirty
        _isDesignDirty = value
        OnIsDesignDirtyChanged(New IsDesignDirtyChangedEventArgs(oldValue, _isDesignDirty))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Each section is assigned through its property so its setter gives it Parent = Me; since the
  ''' setters reject Nothing, a project built here has all ten sections present.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    BuildingDimensions = New BuildingDimensions
    Site = New Site
    DynamicPressures = New DynamicPressures
    ExternalPressureCoefficients = New ExternalPressureCoefficients
    InternalPressureCoefficients = New InternalPressureCoefficients
    OverallAppliedWindLoads = New OverallAppliedWindLoads
    LoadFactors = New LoadFactors
    LoadCombinations = New LoadCombinations
    GeneralLoads = New GeneralLoads
    SnowLoadCases = New SnowLoadCases
  End Sub

  ''' <summary>
  ''' Gives each purlin, in bays along and across the building, its own copy of the project's
  ''' general loads.
  ''' </summary>
  Public Sub CopyGeneralLoadsToPurlins()
    ' The two-element array lets along and across bays share one inner loop; frames without bays
    ' and bays without purlins are simply passed over.
    For Each frame As BuildingDimensionsFrame In BuildingDimensions.BuildingDimensionsFrames
      For Each bays As Bays In New Bays() {frame.BuildingBays.AlongTheBuildingBays, frame.BuildingBays.AcrossTheBuildingBays}
        For Each frameBay As Bay In bays
          For Each purlin As BayPurlin In frameBay.BayPurlins
            purlin.UnfactoredDeadLoad_kNm2 = GeneralLoads.UnfactoredDeadLoad_kNm2
            purlin.UnfactoredServiceLoad_kNm2 = GeneralLoads.UnfactoredServiceLoad_kNm2
            purlin.UnfactoredSuperimposedLoad_kNm2 = GeneralLoads.UnfactoredSuperimposedLoad_kNm2
          Next
        Next
      Next
    Next
  End Sub

  ''' <summary>
  ''' Returns Nothing without raising any event when the file is missing. Otherwise the file is
  ''' upgraded in place first, then deserialized into a new Project that becomes the shared instance
  ''' before it is returned.
  ''' </summary>
  Public Shared Function Load(ByVal projectPath As String) As Project
    If System.IO.File.Exists(projectPath) = True Then
      RaiseEvent LoadStatusUpdate("Loading project", 0)
      ' Must run before the stream opens: it rewrites the file, so the serializer reads the
      ' renamed elements.
      UpgradeProjectFile(projectPath)
      Dim fs As New System.IO.FileStream(projectPath, IO.FileMode.OpenOrCreate, IO.FileAccess.Read, IO.FileShare.Read)
      Try

      RaiseEvent LoadStatusUpdate("Loading project", 25)
      Dim xmls As New Xml.Serialization.XmlSerializer(GetType(Project))

      RaiseEvent LoadStatusUpdate("Loading project", 50)
      Dim readerSettings As New Xml.XmlReaderSettings
      ' With DTD processing prohibited, a file containing a DTD makes the reader throw an
      ' XmlException instead of loading; a Nothing resolver means no external resources are
      ' resolved.
      readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
      readerSettings.XmlResolver = Nothing
      ' The shared instance is replaced here, before the refresh below; if a later step throws,
      ' Finally still closes the stream and the exception propagates with the new instance already
      ' shared.
      _sharedInstance = CType(xmls.Deserialize(Xml.XmlReader.Create(fs, readerSettings)), Project)

      ' Refreshes in frame, bay, purlin order, along bays then across bays, so each object is
      ' refreshed after the one that contains it; UpdateBayPurlins repeats this same pass.
      For Each frame As BuildingDimensionsFrame In _sharedInstance.BuildingDimensions.BuildingDimensionsFrames
        frame.UpdateParentDependentProperties()
        For Each frameBay As Bay In frame.BuildingBays.AlongTheBuildingBays
          frameBay.UpdateParentDependentProperties()
          For Each purlin As BayPurlin In frameBay.BayPurlins
            purlin.UpdateParentDependentProperties()
          Next
        Next
        For Each frameBay As Bay In frame.BuildingBays.AcrossTheBuildingBays
          frameBay.UpdateParentDependentProperties()
          For Each purlin As BayPurlin In frameBay.BayPurlins
            purlin.UpdateParentDependentProperties()
          Next
        Next
      Next
      ' Runs after the refresh so the general loads read from the file overwrite whatever
      ' per-purlin dead, service and superimposed values were deserialized.
      _sharedInstance.CopyGeneralLoadsToPurlins()
      RaiseEvent LoadStatusUpdate("Loading project", 75)

      Finally
      fs.Close()
      End Try
      ' Set after loading because ProjectPath is itself serialized and would otherwise keep the
      ' path stored inside the file.
      _sharedInstance.ProjectPath = projectPath
      RaiseEvent LoadStatusUpdate("Project load complete", 100)

      Return _sharedInstance
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Records the path, then opens the file with FileMode.Create so an existing file is truncated,
  ''' and shares it with no one while writing.
  ''' </summary>
  Public Sub Save(ByVal projectPath As String)
    RaiseEvent SaveStatusUpdate("Saving project", 0)

    _projectPath = projectPath

    Dim fs As New System.IO.FileStream(projectPath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
    Try

    RaiseEvent SaveStatusUpdate("Saving project", 25)
    Dim xmls As New Xml.Serialization.XmlSerializer(GetType(Project))

    RaiseEvent SaveStatusUpdate("Saving project", 50)
    ' Created is stamped only on the first save, while it still holds Date's default; LastModified
    ' changes on every save. Both are set before Serialize so the file carries them.
    If _created = Nothing Then _created = Now
    _lastModified = Now
    xmls.Serialize(fs, Me)

    RaiseEvent SaveStatusUpdate("Saving project", 75)
    Finally
    fs.Close()
    End Try

    RaiseEvent SaveStatusUpdate("Project save complete", 100)
  End Sub

  ''' <summary>
  ''' Properties are matched by position. Each destination property is first set to Nothing and then
  ''' given the source value when the names at that index agree. Only String and value properties
  ''' are copied: the sections (BuildingDimensions, Site and the rest) cannot be set to Nothing and
  ''' are not shared, so the destination keeps its own.
  ''' </summary>
  Public Sub CopyTo(ByVal destinationObject As Project)
    ' Get the properties
    Dim sourceProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(Me)
    Dim destinationProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(destinationObject)

    ' Loop through each of the properties updating nothing items and string items
    For i As Integer = 0 To sourceProperties.Count - 1
      If Not destinationProperties.Item(i).PropertyType.IsValueType AndAlso destinationProperties.Item(i).PropertyType IsNot GetType(String) Then Continue For
      ' Clearing first means a property whose name differs at this index ends up as Nothing or its
      ' type's default. IsDesignDirty is a Boolean and passes through here too, so a True
      ' destination raises IsDesignDirtyChanged when cleared, and again if the source value is
      ' True.
      destinationProperties.Item(i).SetValue(destinationObject, Nothing)

      If destinationProperties.Item(i).Name = sourceProperties.Item(i).Name Then
        destinationProperties.Item(i).SetValue(destinationObject, sourceProperties.Item(i).GetValue(Me))
      End If
    Next
  End Sub

  ''' <summary>
  ''' Returns -1 at the first position whose names differ or whose String values differ, else 0,
  ''' since Return Nothing gives an Integer's default. Only String properties count: two projects
  ''' differing only in LastModified, Dirty or a section compare as 0. The result is never positive,
  ''' so it tells equal from unequal rather than giving an order. Nothing and an empty string count
  ''' as equal under VB string comparison, and obj must be a Project or CType throws.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    ' Compare all items
    Dim compareSourceProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(Me)
    Dim compareDestinationProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(CType(obj, Project))

    ' Loop through each of the properties comparing the string items
    For i As Integer = 0 To compareSourceProperties.Count - 1
      If compareSourceProperties.Item(i).Name = compareDestinationProperties.Item(i).Name Then
        Dim propertyType As String = compareSourceProperties.Item(i).PropertyType.Name.ToUpper
        If propertyType = "STRING" Then
          If CStr(compareSourceProperties.Item(i).GetValue(Me)) <> CStr(compareDestinationProperties.Item(i).GetValue(obj)) Then
            Return -1
          End If
        End If
      Else
        Return -1
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Runs two full passes over the tree: first every frame, bay and purlin is refreshed, then each
  ''' purlin either gets a section chosen or has its loads recalculated and its current section
  ''' rechecked.
  ''' </summary>
  Public Sub UpdateBayPurlins(ByVal alwaysSelect As Boolean)
    ' Re-run load calcs
    Dim sectionList As TallaTra.Solrorel.Sections.MultibeamSections = TallaTra.Solrorel.Sections.Sections.SharedInstance.MultibeamSections
    Dim value As Single = 0
    Dim bdframes As BuildingDimensionsFrames = BuildingDimensions.BuildingDimensionsFrames
    Dim frameCount As Integer = bdframes.Count
    ' Progress budget split top-down: with 4 frames each gets 250; a frame with 2 along and 3
    ' across bays gives 50 per bay; a bay with 4 purlins gives 12.5 per purlin. Zero counts skip
    ' the division rather than divide by zero.
    Dim frameProgressShare As Single = _statusMaximum
    If frameCount <> 0 Then frameProgressShare /= frameCount

    ' Prepare values
    For Each bdframe As BuildingDimensionsFrame In bdframes
      bdframe.UpdateParentDependentProperties()
      For Each frameBay As Bay In bdframe.BuildingBays.AlongTheBuildingBays
        frameBay.UpdateParentDependentProperties()
        For Each purlin As BayPurlin In frameBay.BayPurlins
          purlin.UpdateParentDependentProperties()
        Next
      Next
      For Each frameBay As Bay In bdframe.BuildingBays.AcrossTheBuildingBays
        frameBay.UpdateParentDependentProperties()
        For Each purlin As BayPurlin In frameBay.BayPurlins
          purlin.UpdateParentDependentProperties()
        Next
      Next
    Next

    ' Calculate loads
    For Each bdframe As BuildingDimensionsFrame In bdframes
      Dim bayProgressShare As Single = frameProgressShare
      Dim totalCount As Integer = bdframe.BuildingBays.AlongTheBuildingBays.Count + bdframe.BuildingBays.AcrossTheBuildingBays.Count
      If totalCount <> 0 Then bayProgressShare /= totalCount

      For Each frameBay As Bay In bdframe.BuildingBays.AlongTheBuildingBays
        Dim purlinProgressShare As Single = bayProgressShare
        Dim purlinCount As Integer = frameBay.BayPurlins.Count
        If purlinCount <> 0 Then purlinProgressShare /= purlinCount
        For Each purlin As BayPurlin In frameBay.BayPurlins
          ' Progress accumulates as a Single before each purlin's work and CInt rounds halves to
          ' even: 12.5 reports 12, 37.5 reports 38. Bays with no purlins add nothing, so the
          ' running value can stay below 1000 until the final event.
          value += purlinProgressShare

          OnStatusUpdate(New StatusUpdateEventArgs(String.Format("Updating Section: Frame {0}, Bay {1}, Purlin Run {2}", bdframe.FrameNumber, frameBay.BayNumber, purlin.PurlinRunNumber), CInt(value)))
          ' alwaysSelect forces SelectSection; otherwise a purlin whose stored section name is not
          ' found in the multibeam section list also gets SelectSection, while a found name goes
          ' through UpdateAppliedLoads and then UpdateSection.
          If alwaysSelect OrElse (sectionList.Item(purlin.SelectedSectionName) Is Nothing) Then
            purlin.SelectSection()
          Else
            purlin.UpdateAppliedLoads()
            purlin.UpdateSection()
          End If

        Next
      Next

      ' Same per-purlin work as the along loop, sharing this frame's bay budget and the same
      ' running value.
      For Each frameBay As Bay In bdframe.BuildingBays.AcrossTheBuildingBays
        Dim purlinProgressShare As Single = bayProgressShare
        Dim purlinCount As Integer = frameBay.BayPurlins.Count
        If purlinCount <> 0 Then purlinProgressShare /= purlinCount
        For Each purlin As BayPurlin In frameBay.BayPurlins
          value += purlinProgressShare

          OnStatusUpdate(New StatusUpdateEventArgs(String.Format("Updating Section: Frame {0}, Bay {1}, Purlin Run {2}", bdframe.FrameNumber, frameBay.BayNumber, purlin.PurlinRunNumber), CInt(value)))
          If alwaysSelect OrElse (sectionList.Item(purlin.SelectedSectionName) Is Nothing) Then
            purlin.SelectSection()
          Else
            purlin.UpdateAppliedLoads()
            purlin.UpdateSection()
          End If
        Next
      Next
    Next

    ' Sends exactly the full scale so listeners finish at 1000 whatever rounding or empty bays
    ' left behind.
    OnStatusUpdate(New StatusUpdateEventArgs("Update complete", _statusMaximum))
  End Sub

  ''' <summary>
  ''' The parameterless form keeps the section of every purlin whose section name is still in the
  ''' section list.
  ''' </summary>
  Public Sub UpdateBayPurlins()
    UpdateBayPurlins(False)
  End Sub

    ''' <summary>
    ''' Rewrites the project file in place on every Load, even when nothing matches. Replacements
    ''' are plain substring swaps: those wrapped in &gt; and &lt; rename an element value that is
    ''' exactly that word, and those ending in &gt; rename opening and closing tags whose names end
    ''' with it. Running it on an upgraded file changes nothing, since no new name contains its old
    ''' pattern.
    ''' </summary>
    Private Shared Sub UpgradeProjectFile(ByVal projectPath As String)
        ' Read the file into a string so we can easily convert values
        Dim sr As New System.IO.StreamReader(projectPath)
        Dim content As String = sr.ReadToEnd
        sr.Close()

        ' Legacy conversion 
        content = content.Replace(">ApexToEaves<", ">ApexToEavesOnSlope<")
        content = content.Replace(">EavesToApex<", ">EavesToApexOnSlope<")
        content = content.Replace(">SupportStart<", ">SupportStartOnSlope<")
        content = content.Replace("DeflectionLimit>", "DeflectionLimit_Downward>")
        content = content.Replace("OuterWallColumnSection>", "OuterWallColumnSectionName>")
        content = content.Replace("InnerWallColumnSection>", "InnerWallColumnSectionName>")
        content = content.Replace("RoofRafterSection>", "RoofRafterSectionName>")
        content = content.Replace("RoofRafterSection>", "RoofRafterSectionName>")

        ' Write the string back to the project file so that it will load normally
        Dim sw As New System.IO.StreamWriter(projectPath)
        sw.Write(content)
        sw.Close()
  End Sub

End Class

''' <summary>
''' Holds the three project-wide unfactored loads that CopyGeneralLoadsToPurlins copies to every
''' purlin; because Parent is ignored by the serializer, only the three Double values reach the
''' file.
''' </summary>
Public Class GeneralLoads

  Private _parent As Object = Nothing
  <System.Xml.Serialization.XmlIgnoreAttribute()> _
  Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal value As Object)
      _parent = value
    End Set
  End Property

  Private _unfactoredDeadLoad_kNm2 As Double
  Public Property UnfactoredDeadLoad_kNm2() As Double
    Get
      Return _unfactoredDeadLoad_kNm2
    End Get
    Set(ByVal value As Double)
      _unfactoredDeadLoad_kNm2 = value
    End Set
  End Property

  Private _unfactoredServiceLoad_kNm2 As Double
  Public Property UnfactoredServiceLoad_kNm2() As Double
    Get
      Return _unfactoredServiceLoad_kNm2
    End Get
    Set(ByVal value As Double)
      _unfactoredServiceLoad_kNm2 = value
    End Set
  End Property

  Private _unfactoredSuperimposedLoad_kNm2 As Double
  Public Property UnfactoredSuperimposedLoad_kNm2() As Double
    Get
      Return _unfactoredSuperimposedLoad_kNm2
    End Get
    Set(ByVal value As Double)
      _unfactoredSuperimposedLoad_kNm2 = value
    End Set
  End Property


  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Lets a caller set the owner directly; assigning the object to a Project's GeneralLoads
  ''' property overwrites it with that project.
  ''' </summary>
  Public Sub New(ByVal parent As Object)
    MyClass.New()

    _parent = parent
  End Sub

End Class
