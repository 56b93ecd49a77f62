' Holds a portal frame transfer model made of six sections (general data, frame geometry,
' restraints, purlins, rails and eaves beams) and moves it between an XML file, this object and a
' Project. Import validates the file against a schema while it loads, then passes each recognised
' child of the PortalTransfer root to the matching section. Export writes the sections back in a
' fixed order. CopyToProject builds building dimensions, bays and purlin runs from the frame
' members; it returns a message string for layouts it does not handle, and it asks subscribers of
' RequestingImportedPurlinSettings to confirm the purlin settings. CopyFromProject writes the
' project's bay purlins back into the purlin section, and Clear must have filled every section
' first, which both constructors ensure.
Imports System.Xml
Imports TallaTra.Configuration
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects

''' <summary>
''' Each instance owns one object per section. Clear re-creates every section and gives it this
''' instance as its Parent. The import, export, bounds and copy members all read or write those same
''' six fields, so they always see the sections left by the latest Clear, Import or property
''' assignment.
''' </summary>
Public Class PortalTransfer

#Region "PortalTransfer"

#Region "Singleton Instantiation"
  ''' <summary>
  ''' Backing field for the shared instance. It stays Nothing until the getter first runs or a
  ''' caller assigns one.
  ''' </summary>
  Private Shared _sharedInstance As PortalTransfer
  ''' <summary>
  ''' The getter creates and clears an instance on first use, so reading SharedInstance never yields
  ''' Nothing. Assigning Nothing through the setter makes the next read build a fresh, empty
  ''' instance. The setter keeps whatever it is given, including an instance that other code still
  ''' holds.
  ''' </summary>
  Public Shared Property SharedInstance() As PortalTransfer
    Get
      If _sharedInstance Is Nothing Then
        _sharedInstance = New PortalTransfer
      End If
      Return _sharedInstance
    End Get
    Set(ByVal Value As PortalTransfer)
      _sharedInstance = Value
    End Set
  End Property
#End Region

#Region "Transfer Document Functions"
  ''' <summary>
  ''' Path or URI last passed to Import or Export. CopyToProjectHeader copies it into the header's
  ''' ProjectPath, and a successful CopyToProject copies it into PortalTransferPath. Import and
  ''' Export both set it before opening the file, so it holds the new name even when the read or
  ''' write then throws.
  ''' </summary>
  Private _transferDocument As String
  Public Property TransferDocument() As String
    Get
      Return _transferDocument
    End Get
    Set(ByVal Value As String)
      _transferDocument = Value
    End Set
  End Property

#End Region

#Region "PortalTransfer Functions"
  ''' <summary>
  ''' Each section field here is replaced by Clear with a new object whose Parent is this instance.
  ''' Assigning a section through its property setter only stores the reference and does not set
  ''' Parent, so a section assigned from outside keeps whatever Parent it already had.
  ''' </summary>
  Private _general As General
  Public Property General() As General
    Get
      Return _general
    End Get
    Set(ByVal Value As General)
      _general = Value
    End Set
  End Property

  Private _frameGeometry As FrameGeometry
  Public Property FrameGeometry() As FrameGeometry
    Get
      Return _frameGeometry
    End Get
    Set(ByVal Value As FrameGeometry)
      _frameGeometry = Value
    End Set
  End Property

  Private _restraintList As RestraintList
  Public Property RestraintList() As RestraintList
    Get
      Return _restraintList
    End Get
    Set(ByVal Value As RestraintList)
      _restraintList = Value
    End Set
  End Property

  Private _purlinList As PurlinList
  Public Property PurlinList() As PurlinList
    Get
      Return _purlinList
    End Get
    Set(ByVal Value As PurlinList)
      _purlinList = Value
    End Set
  End Property

  Private _railList As RailList
  Public Property RailList() As RailList
    Get
      Return _railList
    End Get
    Set(ByVal Value As RailList)
      _railList = Value
    End Set
  End Property

  Private _eavesBeamList As EavesBeamList
  Public Property EavesBeamList() As EavesBeamList
    Get
      Return _eavesBeamList
    End Get
    Set(ByVal Value As EavesBeamList)
      _eavesBeamList = Value
    End Set
  End Property

  ''' <summary>
  ''' Returns the RoofType based on the frame geometry
  ''' Returns hipped if hip rakers exist, monopitch if a monopitch rafter exists
  ''' Otherwise returns gabled for LH and RH rafter slopes (or flat if no slopes are provided or both are less than 6 degrees)
  ''' Does not support mansard roofs
  ''' </summary>
  Public ReadOnly Property RoofType() As BuildingDimensions.RoofTypes
    Get
      ' Rafter order matters here. The loop records the slope of each LH and RH rafter it meets
      ' and stops only once both sides hold a value. If several LH rafters come before the first
      ' RH one, the last of those LH slopes is used. Double.MinValue marks a side that has not
      ' been seen yet.
      Dim currentRafter As Rafter

      ' Test for hipped roof [hiprakers exist]
      If _frameGeometry.HipRakerList.Count > 0 Then
        ' Any hip raker decides the type before the rafters are examined, even when monopitch
        ' rafters are also present.
        Return BuildingDimensions.RoofTypes.Hipped
      End If

      ' Test for gabled or monopitch roof
      Dim leftSlope As Double = Double.MinValue
      Dim rightSlope As Double = Double.MinValue
      For Each currentRafter In _frameGeometry.RafterList
        Select Case currentRafter.MemberType
          Case Rafter.MemberTypes.MonopitchRafter
            ' Returns on the first monopitch rafter it meets, so monopitch wins over any LH/RH
            ' pair that appears later in the list.
            Return BuildingDimensions.RoofTypes.MonoPitched
          Case Rafter.MemberTypes.LHRafter
            leftSlope = currentRafter.Pitch_degrees
          Case Rafter.MemberTypes.RHRafter
            rightSlope = currentRafter.Pitch_degrees
        End Select
        If leftSlope <> Double.MinValue AndAlso rightSlope <> Double.MinValue Then Exit For
      Next

      ' With no LH or RH rafter at all, for example only flat or mansard member types, the roof
      ' counts as flat.
      If leftSlope = Double.MinValue AndAlso rightSlope = Double.MinValue Then Return BuildingDimensions.RoofTypes.FlatWithSharpEaves
      ' Both slopes must be under 6 for a flat result. Slopes of 3 and 4 give flat, while 3 and 10
      ' give duo pitched. When only one side was found, the other is still Double.MinValue and
      ' passes the test, so the result depends on the found slope alone.
      If leftSlope < 6 AndAlso rightSlope < 6 Then Return BuildingDimensions.RoofTypes.FlatWithSharpEaves
      Return BuildingDimensions.RoofTypes.DuoPitched
    End Get
  End Property

#End Region

#End Region

#Region "Constructor"

  ''' <summary>
  ''' Clear fills every section, so all section properties can be used straight after construction.
  ''' </summary>
  Public Sub New()
    Clear()
  End Sub

  ''' <summary>
  ''' Builds an empty instance and then imports at once. Import calls Clear again before it reads
  ''' anything.
  ''' </summary>
  Public Sub New(ByVal transferDocument As String, ByVal transferSchema As String)
    Me.New()

    Import(transferDocument, transferSchema)
  End Sub

#End Region

#Region "Clear"

  ''' <summary>
  ''' Resets the model by replacing the six sections rather than emptying them, and links each new
  ''' section back to this instance through Parent. Any outside code still holding an old section
  ''' object keeps it, and that object is no longer reachable from this instance.
  ''' </summary>
  Public Sub Clear()
    _general = New General()
    _general.Parent = Me
    _frameGeometry = New FrameGeometry()
    _frameGeometry.Parent = Me
    _restraintList = New RestraintList()
    _restraintList.Parent = Me
    _purlinList = New PurlinList()
    _purlinList.Parent = Me
    _railList = New RailList()
    _railList.Parent = Me
    _eavesBeamList = New EavesBeamList()
    _eavesBeamList.Parent = Me
  End Sub

#End Region

#Region "Import"

  ''' <summary>
  ''' Each section that starts importing raises a report on a scale of 125 up to 875, in steps of
  ''' 125. The final report uses _statusMaximum. A section missing from the file raises no report,
  ''' so listeners can see the progress value jump.
  ''' </summary>
  Public Event ImportStatusUpdate(ByVal statusText As String, ByVal statusProgress As Integer)

  ''' <summary>
  ''' Top of the progress scale, shared by import and export as the value of their completion
  ''' reports.
  ''' </summary>
  Const _statusMaximum As Integer = 1000

  ''' <summary>
  ''' Loads the file at transferDocument and validates it against the schema file at transferSchema
  ''' as it reads. It then passes each known child of the PortalTransfer root element to its
  ''' section's Import, along with this instance. A section whose element is absent stays as the
  ''' empty object left by Clear. A repeated element is imported again in document order, so the
  ''' later element's Import call runs on the same section object.
  ''' </summary>
  Public Sub Import(ByVal transferDocument As String, ByVal transferSchema As String)
  ' Clearing first means an exception during loading leaves empty sections rather than the
  ' previous model.
  Clear()
  ' Stored before reading begins, so it holds the new path even if the load throws.
  _transferDocument = transferDocument
    Dim statusIncrement As Integer = 125
    RaiseEvent ImportStatusUpdate("Importing", statusIncrement * 1)
    Dim xmlFastrak As New System.Xml.XmlDocument
    'XmlTextReader reads it readonly and quickly
    Dim xmlFastrakStream As New System.Xml.XmlTextReader(transferDocument)
    'XmlValidatingReader validates it as it reads
    Dim xmlFastrakValidated As New System.Xml.XmlValidatingReader(xmlFastrakStream)
    ' The schema has its own reader. Adding it with a Nothing namespace lets the schema's own
    ' declared target namespace be used for validation.
    Dim xmlFastrakSchemaStream As New XmlTextReader(transferSchema)
    With xmlFastrakValidated
      .Schemas.Add(Nothing, xmlFastrakSchemaStream)
      .ValidationType = ValidationType.Schema
      ' With a handler attached, the validating reader sends schema errors to the handler instead
      ' of throwing. An invalid document therefore still loads, and its sections are imported as
      ' usual.
      AddHandler .ValidationEventHandler, AddressOf ImportValidationHandler
    End With
    Try
      ' Load pulls the whole document through the validating reader. Malformed XML still throws
      ' here, and the Finally block still closes the document and schema readers.
      xmlFastrak.Load(xmlFastrakValidated)
    Finally
      xmlFastrakStream.Close()
      xmlFastrakSchemaStream.Close()
    End Try
    Dim xmlElement As XmlNode
    Dim xmlElementChild As XmlNode
    Dim xmlElementChildNodeName As String
    ' Walks only the top-level nodes. The XML declaration, comments and whitespace never match a
    ' Case, so they are passed over.
    For Each xmlElement In xmlFastrak.ChildNodes
      With xmlElement
        ' A root element with any other name is skipped silently, which leaves every section
        ' empty.
        Select Case xmlElement.Name
          Case "PortalTransfer"
            For Each xmlElementChild In xmlElement.ChildNodes
              With xmlElementChild
                xmlElementChildNodeName = xmlElementChild.Name
                ' Child names are matched case-sensitively, and any child without a matching Case
                ' is ignored.
                Select Case xmlElementChildNodeName
                  Case "General"
                    RaiseEvent ImportStatusUpdate("Importing General Section", statusIncrement * 2)
                    _general.Import(Me, xmlElementChild.ChildNodes)
                  Case "FrameGeometry"
                    RaiseEvent ImportStatusUpdate("Importing Frame Geometry Section", statusIncrement * 3)
                    _frameGeometry.Import(Me, xmlElementChild.ChildNodes)
                  Case "RestraintList"
                    RaiseEvent ImportStatusUpdate("Importing Restraint List Section", statusIncrement * 4)
                    _restraintList.Import(Me, xmlElementChild.ChildNodes)
                  Case "PurlinList"
                    RaiseEvent ImportStatusUpdate("Importing Purlin List Section", statusIncrement * 5)
                    _purlinList.Import(Me, xmlElementChild.ChildNodes)
                  Case "RailList"
                    RaiseEvent ImportStatusUpdate("Importing Rail List Section", statusIncrement * 6)
                    _railList.Import(Me, xmlElementChild.ChildNodes)
                  Case "EavesBeamList"
                    RaiseEvent ImportStatusUpdate("Importing EavesBeam List Section", statusIncrement * 7)
                    _eavesBeamList.Import(Me, xmlElementChild.ChildNodes)
                End Select
              End With
            Next
        End Select
      End With
    Next
    ' Reported even when no section element was found in the file.
    RaiseEvent ImportStatusUpdate("Import complete", _statusMaximum)
  End Sub

  ''' <summary>
  ''' Writes the severity and message to the console and nothing else. The load carries on, and no
  ''' record is kept for the caller to inspect. Because the method is Shared, each Import call
  ''' attaches it to that call's own reader.
  ''' </summary>
  Public Shared Sub ImportValidationHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
    System.Console.WriteLine("***Validation error")
    System.Console.WriteLine("Severity:{0}", e.Severity)
    System.Console.WriteLine("Message:{0}", e.Message)
  End Sub
#End Region

#Region "Export"

  ''' <summary>
  ''' Uses the same scale as import: 125 for the start, 250 to 875 as each of the six sections
  ''' begins, then _statusMaximum once the file is closed.
  ''' </summary>
  Public Event ExportStatusUpdate(ByVal statusText As String, ByVal statusProgress As Integer)

  ''' <summary>
  ''' Writes all six sections in a fixed order into one shared writer, and each section writes its
  ''' own elements. Import matches sections by name, so this order is not required when reading.
  ''' Export only reads the sections and leaves the model as it is.
  ''' </summary>
  Public Sub Export(ByVal transferDocument As String)
  _transferDocument = transferDocument
    Dim statusIncrement As Integer = 125
    RaiseEvent ExportStatusUpdate("Exporting", statusIncrement * 1)
    ' The writer uses UTF-8 and indented formatting, and it creates or overwrites the file at the
    ' given path.
    Dim xmlFastrakStream As New XmlTextWriter(transferDocument, System.Text.Encoding.UTF8)
    With xmlFastrakStream
      .Formatting = Formatting.Indented
      .WriteStartDocument()
      ' Every section is written inside this root element, which Import looks for by its local
      ' name.
      .WriteStartElement("PortalTransfer", "http://tempuri.org/XMLSchema.xsd")
      ' A descriptive comment written as the first child of the root, ahead of the sections.
      .WriteComment("Open standard for information exchange between" & vbCrLf & "Portal Frame Design software and Purlin/Rail Manufacturers" & vbCrLf & "Version 1.0.1 Developed by CSC (UK) Ltd and Ward Building Components Ltd")
      RaiseEvent ExportStatusUpdate("Exporting General Section", statusIncrement * 2)
      _general.Export(xmlFastrakStream)
      RaiseEvent ExportStatusUpdate("Exporting Frame Geometry Section", statusIncrement * 3)
      _frameGeometry.Export(xmlFastrakStream)
      RaiseEvent ExportStatusUpdate("Exporting Restraint List Section", statusIncrement * 4)
      _restraintList.Export(xmlFastrakStream)
      RaiseEvent ExportStatusUpdate("Exporting Purlin List Section", statusIncrement * 5)
      _purlinList.Export(xmlFastrakStream)
      RaiseEvent ExportStatusUpdate("Exporting Rail List Section", statusIncrement * 6)
      _railList.Export(xmlFastrakStream)
      RaiseEvent ExportStatusUpdate("Exporting EavesBeam List Section", statusIncrement * 7)
      _eavesBeamList.Export(xmlFastrakStream)
      ' WriteEndDocument closes any elements still open, including the root, so the sections do
      ' not need to close it.
      .WriteEndDocument()
      ' Flush and then Close commit the file. The completion report is raised only after the
      ' writer is closed.
      .Flush()
      .Close()
    End With
    RaiseEvent ExportStatusUpdate("Export complete", _statusMaximum)
  End Sub

#End Region

#Region "Bounds"

  ''' <summary>
  ''' Folds four sections (frame, purlins, rails and eaves beams) with Math.Min, starting from
  ''' Double.MaxValue; restraints are not included. If none of the four reports a value below the
  ''' seed, the result is 0 rather than the sentinel.
  ''' </summary>
  Public ReadOnly Property MinimumXCoordinate_mm() As Double
    Get
      Dim currentMinimum As Double = Double.MaxValue
      currentMinimum = Math.Min(currentMinimum, _frameGeometry.MinimumXCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _purlinList.MinimumXCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _railList.MinimumXCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _eavesBeamList.MinimumXCoordinate_mm)
      ' For example, sections returning 100, 50, Double.MaxValue and 75 give 50. If all four
      ' return Double.MaxValue, the result is 0.
      If currentMinimum = Double.MaxValue Then currentMinimum = 0
      Return currentMinimum
    End Get
  End Property

  ''' <summary>
  ''' Same fold as the X minimum, applied to Y coordinates.
  ''' </summary>
  Public ReadOnly Property MinimumYCoordinate_mm() As Double
    Get
      Dim currentMinimum As Double = Double.MaxValue
      currentMinimum = Math.Min(currentMinimum, _frameGeometry.MinimumYCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _purlinList.MinimumYCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _railList.MinimumYCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _eavesBeamList.MinimumYCoordinate_mm)
      If currentMinimum = Double.MaxValue Then currentMinimum = 0
      Return currentMinimum
    End Get
  End Property

  ''' <summary>
  ''' Same fold as the X minimum, applied to Z coordinates.
  ''' </summary>
  Public ReadOnly Property MinimumZCoordinate_mm() As Double
    Get
      Dim currentMinimum As Double = Double.MaxValue
      currentMinimum = Math.Min(currentMinimum, _frameGeometry.MinimumZCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _purlinList.MinimumZCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _railList.MinimumZCoordinate_mm)
      currentMinimum = Math.Min(currentMinimum, _eavesBeamList.MinimumZCoordinate_mm)
      If currentMinimum = Double.MaxValue Then currentMinimum = 0
      Return currentMinimum
    End Get
  End Property

  ''' <summary>
  ''' Mirror of the minimum: folds with Math.Max starting from Double.MinValue, and returns 0 when
  ''' nothing rose above the seed.
  ''' </summary>
  Public ReadOnly Property MaximumXCoordinate_mm() As Double
    Get
      Dim currentMaximum As Double = Double.MinValue
      currentMaximum = Math.Max(currentMaximum, _frameGeometry.MaximumXCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _purlinList.MaximumXCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _railList.MaximumXCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _eavesBeamList.MaximumXCoordinate_mm)
      ' For example, 12000, Double.MinValue, 11800 and 12100 give 12100.
      If currentMaximum = Double.MinValue Then currentMaximum = 0
      Return currentMaximum
    End Get
  End Property

  ''' <summary>
  ''' Same fold as the X maximum, applied to Y coordinates.
  ''' </summary>
  Public ReadOnly Property MaximumYCoordinate_mm() As Double
    Get
      Dim currentMaximum As Double = Double.MinValue
      currentMaximum = Math.Max(currentMaximum, _frameGeometry.MaximumYCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _purlinList.MaximumYCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _railList.MaximumYCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _eavesBeamList.MaximumYCoordinate_mm)
      If currentMaximum = Double.MinValue Then currentMaximum = 0
      Return currentMaximum
    End Get
  End Property

  ''' <summary>
  ''' Same fold as the X maximum, applied to Z coordinates.
  ''' </summary>
  Public ReadOnly Property MaximumZCoordinate_mm() As Double
    Get
      Dim currentMaximum As Double = Double.MinValue
      currentMaximum = Math.Max(currentMaximum, _frameGeometry.MaximumZCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _purlinList.MaximumZCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _railList.MaximumZCoordinate_mm)
      currentMaximum = Math.Max(currentMaximum, _eavesBeamList.MaximumZCoordinate_mm)
      If currentMaximum = Double.MinValue Then currentMaximum = 0
      Return currentMaximum
    End Get
  End Property

#End Region

#Region "Project"

  ''' <summary>
  ''' Copies Header data from the Links data object into the destination object parameter
  ''' </summary>
  ''' <param name="destinationObject"></param>
  ''' <remarks></remarks>
  Public Sub CopyToProjectHeader(ByVal destinationObject As ProjectHeader)
    'DataTransfer
    destinationObject.ProjectPath = _transferDocument
    'General
    With General
      ' Client and Notes are always set to empty strings, overwriting whatever the header already
      ' held.
      With .ProjectReferences
        destinationObject.JobNumber = .JobNumber()
        destinationObject.Title = .Title()
        destinationObject.Structure = .StructureDetails()
        destinationObject.Engineer = .Engineer()
        destinationObject.Client = ""
        destinationObject.Notes = ""
      End With
    End With

    ' Created (first time saved)
    Dim tmpCreated As Date = Date.MaxValue
    ' Created is the earliest section time stamp. The fold starts at Date.MaxValue and uses
    ' DateMin, which skips any stamp equal to Nothing (Date.MinValue) instead of letting it win.
    ' With stamps Nothing, T2 and T1, where T1 is earlier, the result is T1. If every stamp is
    ' Nothing, Created stays Date.MaxValue.
    tmpCreated = PortalTransfer.DateMin(tmpCreated, General.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, FrameGeometry.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, RestraintList.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, PurlinList.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, RailList.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, EavesBeamList.ChangeControl.TimeStamp)
    destinationObject.Created = tmpCreated

    ' LastModified (last time saved)
    Dim tmpLastModified As Date = Nothing
    ' LastModified is the latest stamp. The seed is Nothing, which DateMax treats as absent, so
    ' the first real stamp replaces it. If every stamp is Nothing, the result stays Nothing.
    tmpLastModified = DateMax(tmpLastModified, General.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, FrameGeometry.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, RestraintList.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, PurlinList.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, RailList.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, EavesBeamList.ChangeControl.TimeStamp)
    destinationObject.LastModified = tmpLastModified
  End Sub

  ''' <summary>
  ''' CopyToProject.
  ''' </summary>
  ''' <param name="destinationObject"></param>
  ''' <returns>An empty string if succeeded, otherwise the reason why the import was aborted or cancelled.</returns>
  ''' <remarks></remarks>
  Public Function CopyToProject(ByVal destinationObject As Project) As String
    'General
    With General
      ' Header fields are copied as in CopyToProjectHeader, except ProjectPath. PortalTransferPath
      ' is set only at the very end, so an aborted or cancelled import never records the path.
      With .ProjectReferences
        destinationObject.JobNumber = .JobNumber()
        destinationObject.Title = .Title()
        destinationObject.Structure = .StructureDetails()
        destinationObject.Engineer = .Engineer()
        destinationObject.Client = ""
        destinationObject.Notes = ""
      End With
    End With
    ' Created (first time saved)
    Dim tmpCreated As Date = Date.MaxValue
    ' Same earliest and latest time stamp folding as in CopyToProjectHeader.
    tmpCreated = PortalTransfer.DateMin(tmpCreated, General.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, FrameGeometry.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, RestraintList.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, PurlinList.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, RailList.ChangeControl.TimeStamp)
    tmpCreated = PortalTransfer.DateMin(tmpCreated, EavesBeamList.ChangeControl.TimeStamp)
    destinationObject.Created = tmpCreated

    ' LastModified (last time saved)
    Dim tmpLastModified As Date = Nothing
    tmpLastModified = DateMax(tmpLastModified, General.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, FrameGeometry.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, RestraintList.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, PurlinList.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, RailList.ChangeControl.TimeStamp)
    tmpLastModified = DateMax(tmpLastModified, EavesBeamList.ChangeControl.TimeStamp)
    destinationObject.LastModified = tmpLastModified

    ' Shared section tables looked up by name. UniversalSection supplies rafter and column depths,
    ' and the multibeam tables supply purlin sections and their references.
    Dim sectionFactory As Sections.Sections = Sections.Sections.SharedInstance

    'Determine BuildingDimensionsFrameList (note GridLines represent eaves line - the end of one frame and start of another)
    Dim sourceRaftersByGridLine As ArrayList ' frame based row of ArrayList of Rafters which share the same GridLine
    ' One ArrayList per grid line. Each holds that grid line's BuildingDimensionsFrame objects in
    ' the order their closing rafters were met.
    Dim gridLinesByFrame As New ArrayList 'List of ArrayLists of frames grouped by GridLine
    ' Frames built for the grid line being processed. A new list replaces it after each grid line
    ' is stored.
    Dim framesByBuilding As New ArrayList 'grouped
    ' The frame being assembled. An LH or flat LH rafter fills its left side, pitch and origin.
    ' The RH, flat RH, monopitch and MansardRHRafter1 cases finish it, add it to framesByBuilding
    ' and start a new one.
    Dim currentBuildingDimensionsFrame As New BuildingDimensionsFrame
    ' Largest number of frames seen on any grid line. Later checks require every grid line to have
    ' exactly this many.
    Dim maxFramesPerSpan As Integer
    ' Written by each rafter case, then overwritten by the highest-apex frame's value. The
    ' multibeam depth limit further down compares section depths against that final value.
    Dim currentRoofSheetingDimension_mm As Double
    ' Each grid line is treated as one cross-section of the building. A rafter belongs to the grid
    ' line only when its start X exactly equals the grid line distance, with no tolerance.
    For Each portalGridLine As GridLine In _frameGeometry.GridLineList
      sourceRaftersByGridLine = New ArrayList
      For Each portalRafter As Rafter In _frameGeometry.RafterList
        If portalRafter.StartCoordinates_mm.x = portalGridLine.DistanceAlongBuilding_mm Then
          sourceRaftersByGridLine.Add(portalRafter)
        End If
      Next
      ' The cases below expect each LH rafter to come before the RH rafter that closes its frame,
      ' so they rely on this sort putting the grid line's rafters in that order.
      sourceRaftersByGridLine.Sort()
      For Each portalRafter As Rafter In sourceRaftersByGridLine
        With portalRafter
          ' VB Select Case does not fall through. A Case with no statements, such as
          ' FlatCentralRafter, MansardLHRafter1, MansardLHRafter2 or MansardRHRafter2, does
          ' nothing for that rafter.
          Select Case .MemberType
            Case Rafter.MemberTypes.LHRafter
              'Get the required data first (Roof Section Size and Wall Column Data)
              Dim currentRoofSectionDepth_mm As Single = .MaximumZCoordinate_mm
              Dim currentHalfRafterSectionDepth_mm As Single = sectionFactory.UniversalSection(.SectionName).SectionDepth_mm / 2
              ' Takes the sheeting dimension from the purlins on this rafter. Without purlins it
              ' falls back to the restraint cladding dimension, then to 0; either fallback gets
              ' half the rafter depth added, which the next subtraction removes again. For
              ' example, with a rafter 533 deep, purlins at 380 give 113.5, and a cladding
              ' dimension of 150 gives 150.
              Dim currentMaximumSheetingDimension_mm As Double = PurlinMaximumSheetingDimension_mm(.MemberId)
              If currentMaximumSheetingDimension_mm = Double.MinValue Then
                currentMaximumSheetingDimension_mm = MaximumCladdingDimension_mm(.MemberId)
                If currentMaximumSheetingDimension_mm = Double.MinValue Then currentMaximumSheetingDimension_mm = 0
                currentMaximumSheetingDimension_mm += currentHalfRafterSectionDepth_mm
              End If
              currentRoofSheetingDimension_mm = currentMaximumSheetingDimension_mm - currentHalfRafterSectionDepth_mm
              ' The wall column is the one found at the rafter's start X and Y. If that column or
              ' its universal section is missing, this side records only its pitch and origin.
              Dim currentPortalWallColumnSection As Column = _frameGeometry.ColumnList.Item(.StartCoordinates_mm.x, .StartCoordinates_mm.y)
              If Not currentPortalWallColumnSection Is Nothing Then
                Dim currentPortalWallColumnUniversalSection As Sections.UniversalSection = sectionFactory.UniversalSection(currentPortalWallColumnSection.SectionName)
                If Not currentPortalWallColumnUniversalSection Is Nothing Then
                  Dim currentHalfWallHeightColumnSectionDepth_mm As Single = currentPortalWallColumnUniversalSection.SectionDepth_mm / 2
                  Dim currentMaximumRailSheetingDimension_mm As Double = RailMaximumSheetingDimension_mm(currentPortalWallColumnSection.MemberId)
                  If currentMaximumRailSheetingDimension_mm = Double.MinValue Then
                    ' With no rails on the column, the project's current face 3 sheeting dimension
                    ' is reused. Adding the half depth here cancels the subtraction on the next
                    ' line, so that value comes through unchanged.
                    currentMaximumRailSheetingDimension_mm = destinationObject.BuildingDimensions.WallFace3SheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
                  End If
                  Dim currentWallSheetingDimension_mm As Double = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm

                  ' The roof offset is the frame's roof cladding thickness plus the roof sheeting
                  ' dimension plus half the rafter depth. For example, 20 + 113.5 + 266.5 gives
                  ' 400.
                  Dim currentRoofCladdingDimension_mm As Double = currentBuildingDimensionsFrame.RoofCladdingThickness_mm + currentRoofSheetingDimension_mm + currentHalfRafterSectionDepth_mm

                  ' The wall offset is built the same way from the face 3 cladding thickness, the
                  ' wall sheeting dimension and half the column depth.
                  Dim currentWallCladdingDimension_mm As Double = currentBuildingDimensionsFrame.WallFace3CladdingThickness_mm + currentWallSheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm

                  ' Duo pitched is passed so that the apex height adds only the roof offset and no
                  ' wall-offset term.
                  Dim currentApexHeight As Single = ApexHeightFromRafterSlopeTop_mm(currentRoofSectionDepth_mm, BuildingDimensions.RoofTypes.DuoPitched, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm)

                  currentBuildingDimensionsFrame.OuterWallColumnSectionName = currentPortalWallColumnSection.SectionName
                  ' Stored as the rail sheeting dimension less half the column depth, the same
                  ' value as currentWallSheetingDimension_mm.
                  currentBuildingDimensionsFrame.WallFace3SheetingDimension_mm = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm
                  ' Do not override if this frame is a pitched bay (2 pitches per frame), and the other pitch is higher.
                  If currentApexHeight > currentBuildingDimensionsFrame.ApexHeight_mm Then
                    ' The roof section, roof sheeting, wall height and gable height all follow
                    ' whichever side gives the higher apex, so they always describe the same
                    ' rafter. Pitched frames set the gable height equal to the wall height.
                    currentBuildingDimensionsFrame.ApexHeight_mm = currentApexHeight
                    currentBuildingDimensionsFrame.RoofRafterSectionName = .SectionName
                    currentBuildingDimensionsFrame.RoofSheetingDimension_mm = currentRoofSheetingDimension_mm
                    currentBuildingDimensionsFrame.WallHeight_mm = WallHeightFromColumnTop_mm(currentPortalWallColumnSection.MaximumZCoordinate_mm, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm, currentHalfRafterSectionDepth_mm, currentHalfWallHeightColumnSectionDepth_mm)
                    currentBuildingDimensionsFrame.GableHeight_mm = currentBuildingDimensionsFrame.WallHeight_mm
                  End If
                End If
              End If
              ' The pitch and origin are set even when the column lookup failed. Origin X is the
              ' grid line distance, and origin Y is the lower Y end of the rafter.
              currentBuildingDimensionsFrame.Face3RoofPitch_degrees = .Pitch_degrees
              currentBuildingDimensionsFrame.Origin_mm = New Drawing.Point3DF(portalGridLine.DistanceAlongBuilding_mm, Math.Min(.StartCoordinates_mm.y, .EndCoordinates_mm.y), 0)
            ' Mirrors the LH case using face 1 values and the inner wall column. It then sets the
            ' width and completes the frame.
            Case Rafter.MemberTypes.RHRafter
              'Get the required data first (Roof Section Size and Wall Column Data)
              Dim currentRoofSectionDepth_mm As Single = .MaximumZCoordinate_mm
              Dim currentHalfRafterSectionDepth_mm As Single = sectionFactory.UniversalSection(.SectionName).SectionDepth_mm / 2
              Dim currentMaximumSheetingDimension_mm As Double = PurlinMaximumSheetingDimension_mm(.MemberId)
              If currentMaximumSheetingDimension_mm = Double.MinValue Then
                currentMaximumSheetingDimension_mm = MaximumCladdingDimension_mm(.MemberId)
                If currentMaximumSheetingDimension_mm = Double.MinValue Then currentMaximumSheetingDimension_mm = 0
                currentMaximumSheetingDimension_mm += currentHalfRafterSectionDepth_mm
              End If
              currentRoofSheetingDimension_mm = currentMaximumSheetingDimension_mm - currentHalfRafterSectionDepth_mm
              ' For an RH rafter the column is still looked up at the rafter's start point, not
              ' its end.
              Dim currentPortalWallColumnSection As Column = _frameGeometry.ColumnList.Item(.StartCoordinates_mm.x, .StartCoordinates_mm.y)
              If Not currentPortalWallColumnSection Is Nothing Then
                Dim currentPortalWallColumnUniversalSection As Sections.UniversalSection = sectionFactory.UniversalSection(currentPortalWallColumnSection.SectionName)
                If Not currentPortalWallColumnUniversalSection Is Nothing Then
                  Dim currentHalfWallHeightColumnSectionDepth_mm As Single = currentPortalWallColumnUniversalSection.SectionDepth_mm / 2
                  Dim currentMaximumRailSheetingDimension_mm As Double = RailMaximumSheetingDimension_mm(currentPortalWallColumnSection.MemberId)
                  If currentMaximumRailSheetingDimension_mm = Double.MinValue Then
                    currentMaximumRailSheetingDimension_mm = destinationObject.BuildingDimensions.WallFace1SheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
                  End If
                  ' CSng rounds the wall sheeting dimension to single precision before it feeds
                  ' the wall offset.
                  Dim currentWallSheetingDimension_mm As Double = CSng(currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm)

                  Dim currentRoofCladdingDimension_mm As Double = currentBuildingDimensionsFrame.RoofCladdingThickness_mm + currentRoofSheetingDimension_mm + currentHalfRafterSectionDepth_mm

                  Dim currentWallCladdingDimension_mm As Double = currentBuildingDimensionsFrame.WallFace1CladdingThickness_mm + currentWallSheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm

                  Dim currentApexHeight As Single = ApexHeightFromRafterSlopeTop_mm(currentRoofSectionDepth_mm, BuildingDimensions.RoofTypes.DuoPitched, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm)

                  currentBuildingDimensionsFrame.InnerWallColumnSectionName = currentPortalWallColumnSection.SectionName
                  currentBuildingDimensionsFrame.WallFace1SheetingDimension_mm = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm
                  ' Do not override if this frame is a pitched bay (2 pitches per frame), and the other pitch is higher.
                  If currentApexHeight > currentBuildingDimensionsFrame.ApexHeight_mm Then
                    currentBuildingDimensionsFrame.ApexHeight_mm = currentApexHeight
                    currentBuildingDimensionsFrame.RoofRafterSectionName = .SectionName
                    currentBuildingDimensionsFrame.RoofSheetingDimension_mm = currentRoofSheetingDimension_mm
                    currentBuildingDimensionsFrame.WallHeight_mm = WallHeightFromColumnTop_mm(currentPortalWallColumnSection.MaximumZCoordinate_mm, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm, currentHalfRafterSectionDepth_mm, currentHalfWallHeightColumnSectionDepth_mm)
                    currentBuildingDimensionsFrame.GableHeight_mm = currentBuildingDimensionsFrame.WallHeight_mm
                  End If
                End If
              End If
              currentBuildingDimensionsFrame.Face1RoofPitch_degrees = .Pitch_degrees
              ' Marked duo pitched for now; whether the frame is really flat is decided later from
              ' both pitches.
              currentBuildingDimensionsFrame.RoofType = BuildingDimensions.RoofTypes.DuoPitched
              ' Width runs from the origin Y set by the LH rafter to this rafter's highest Y. For
              ' example, an origin of 0 and a maximum Y of 15000 give a width of 15000.
              currentBuildingDimensionsFrame.Width_mm = .MaximumYCoordinate_mm - currentBuildingDimensionsFrame.Origin_mm.Y
              ' Storing the frame and replacing currentBuildingDimensionsFrame closes the pair, so
              ' the next LH rafter starts a fresh frame.
              framesByBuilding.Add(currentBuildingDimensionsFrame)
              currentBuildingDimensionsFrame = New BuildingDimensionsFrame
            ' A monopitch rafter forms a whole frame by itself. The column at its start supplies
            ' the face 3 data, and the column at its end supplies the face 1 data.
            Case Rafter.MemberTypes.MonopitchRafter
              Dim monopitchWallHeight As Single
              Dim monopitchApexHeight As Single

              'Get the required data first (LH Roof Section Size and Left Wall Column Data)
              Dim currentRoofSectionDepth_mm As Single = .MaximumZCoordinate_mm
              Dim currentHalfRafterSectionDepth_mm As Single = sectionFactory.UniversalSection(.SectionName).SectionDepth_mm / 2
              Dim currentMaximumSheetingDimension_mm As Double = PurlinMaximumSheetingDimension_mm(.MemberId)
              If currentMaximumSheetingDimension_mm = Double.MinValue Then
                currentMaximumSheetingDimension_mm = MaximumCladdingDimension_mm(.MemberId)
                If currentMaximumSheetingDimension_mm = Double.MinValue Then currentMaximumSheetingDimension_mm = 0
                currentMaximumSheetingDimension_mm += currentHalfRafterSectionDepth_mm
              End If
              currentRoofSheetingDimension_mm = currentMaximumSheetingDimension_mm - currentHalfRafterSectionDepth_mm
              Dim currentRoofCladdingDimension_mm As Double = currentBuildingDimensionsFrame.RoofCladdingThickness_mm + currentRoofSheetingDimension_mm + currentHalfRafterSectionDepth_mm

              '#Left Wall Column Data
              Dim currentPortalWallColumnSection As Column = _frameGeometry.ColumnList.Item(.StartCoordinates_mm.x, .StartCoordinates_mm.y)
              ' Unlike the LH and RH cases, this uses the column and its section with no Nothing
              ' check. A monopitch rafter therefore needs columns with known universal sections at
              ' both ends.
              Dim currentHalfWallHeightColumnSectionDepth_mm As Single = sectionFactory.UniversalSection(currentPortalWallColumnSection.SectionName).SectionDepth_mm / 2
              Dim currentMaximumRailSheetingDimension_mm As Double = RailMaximumSheetingDimension_mm(currentPortalWallColumnSection.MemberId)
              If currentMaximumRailSheetingDimension_mm = Double.MinValue Then
                currentMaximumRailSheetingDimension_mm = destinationObject.BuildingDimensions.WallFace3SheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              End If
              Dim currentWallSheetingDimension_mm As Double = CSng(currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm)
              currentBuildingDimensionsFrame.OuterWallColumnSectionName = currentPortalWallColumnSection.SectionName
              Dim currentWallCladdingDimension_mm As Double = currentBuildingDimensionsFrame.WallFace3CladdingThickness_mm + currentWallSheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              ' Wall height measured at the start column with that column's wall offset.
              monopitchWallHeight = WallHeightFromColumnTop_mm(currentPortalWallColumnSection.MaximumZCoordinate_mm, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm, currentHalfRafterSectionDepth_mm, currentHalfWallHeightColumnSectionDepth_mm)
              currentBuildingDimensionsFrame.WallFace3SheetingDimension_mm = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm

              '#Right Wall Column Data
              currentPortalWallColumnSection = _frameGeometry.ColumnList.Item(.EndCoordinates_mm.x, .EndCoordinates_mm.y)
              currentHalfWallHeightColumnSectionDepth_mm = sectionFactory.UniversalSection(currentPortalWallColumnSection.SectionName).SectionDepth_mm / 2
              currentMaximumRailSheetingDimension_mm = RailMaximumSheetingDimension_mm(currentPortalWallColumnSection.MemberId)
              If currentMaximumRailSheetingDimension_mm = Double.MinValue Then
                currentMaximumRailSheetingDimension_mm = destinationObject.BuildingDimensions.WallFace1SheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              End If
              currentWallSheetingDimension_mm = CSng(currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm)
              currentBuildingDimensionsFrame.InnerWallColumnSectionName = currentPortalWallColumnSection.SectionName
              Dim currentRightWallCladdingDimension_mm As Double = currentBuildingDimensionsFrame.WallFace1CladdingThickness_mm + currentWallSheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              ' Height at the end column, from the same wall-height formula using the end column's
              ' depth and offset.
              monopitchApexHeight = WallHeightFromColumnTop_mm(currentPortalWallColumnSection.MaximumZCoordinate_mm, .Pitch_degrees, currentRoofCladdingDimension_mm, currentRightWallCladdingDimension_mm, currentHalfRafterSectionDepth_mm, currentHalfWallHeightColumnSectionDepth_mm)
              currentBuildingDimensionsFrame.WallFace1SheetingDimension_mm = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm

              '#Set the WallHeight and the GableHeight
              If monopitchApexHeight > monopitchWallHeight Then
                currentBuildingDimensionsFrame.WallHeight_mm = monopitchWallHeight
                currentBuildingDimensionsFrame.GableHeight_mm = monopitchApexHeight
              Else
                currentBuildingDimensionsFrame.WallHeight_mm = monopitchApexHeight
                currentBuildingDimensionsFrame.GableHeight_mm = monopitchWallHeight
              End If

              '#Get and set the Apex Height, Roof Rafter Section Name, Roof Sheeting Dimesion and Roof Pitch
              If .StartCoordinates_mm.z > .EndCoordinates_mm.z Then
                currentBuildingDimensionsFrame.ApexHeight_mm = ApexHeightFromRafterSlopeTop_mm(currentRoofSectionDepth_mm, BuildingDimensions.RoofTypes.MonoPitched, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm)
              Else
                currentBuildingDimensionsFrame.ApexHeight_mm = ApexHeightFromRafterSlopeTop_mm(currentRoofSectionDepth_mm, BuildingDimensions.RoofTypes.MonoPitched, .Pitch_degrees, currentRoofCladdingDimension_mm, currentRightWallCladdingDimension_mm)
              End If
              currentBuildingDimensionsFrame.RoofRafterSectionName = .SectionName
              currentBuildingDimensionsFrame.RoofSheetingDimension_mm = currentRoofSheetingDimension_mm
              ' A monopitch pitch is stored in RoofPitch_degrees, the single-pitch field, rather
              ' than in the face fields.
              currentBuildingDimensionsFrame.RoofPitch_degrees = .Pitch_degrees
              currentBuildingDimensionsFrame.Origin_mm = New Drawing.Point3DF(portalGridLine.DistanceAlongBuilding_mm, Math.Min(.StartCoordinates_mm.y, .EndCoordinates_mm.y), 0)
              currentBuildingDimensionsFrame.RoofType = BuildingDimensions.RoofTypes.MonoPitched
              currentBuildingDimensionsFrame.Width_mm = .MaximumYCoordinate_mm - currentBuildingDimensionsFrame.Origin_mm.Y
              framesByBuilding.Add(currentBuildingDimensionsFrame)
              currentBuildingDimensionsFrame = New BuildingDimensionsFrame
            ' Same as the LH case, but the pitch goes into HippedRoofPitch_degrees and the column
            ' is used without a Nothing check.
            Case Rafter.MemberTypes.FlatLHRafter
              'Get the required data first (Roof Section Size and Wall Column Data)
              Dim currentRoofSectionDepth_mm As Single = .MaximumZCoordinate_mm
              Dim currentHalfRafterSectionDepth_mm As Single = sectionFactory.UniversalSection(.SectionName).SectionDepth_mm / 2
              Dim currentMaximumSheetingDimension_mm As Double = PurlinMaximumSheetingDimension_mm(.MemberId)
              If currentMaximumSheetingDimension_mm = Double.MinValue Then
                currentMaximumSheetingDimension_mm = MaximumCladdingDimension_mm(.MemberId)
                If currentMaximumSheetingDimension_mm = Double.MinValue Then currentMaximumSheetingDimension_mm = 0
                currentMaximumSheetingDimension_mm += currentHalfRafterSectionDepth_mm
              End If
              currentRoofSheetingDimension_mm = currentMaximumSheetingDimension_mm - currentHalfRafterSectionDepth_mm
              Dim currentPortalWallColumnSection As Column = _frameGeometry.ColumnList.Item(.StartCoordinates_mm.x, .StartCoordinates_mm.y)
              Dim currentHalfWallHeightColumnSectionDepth_mm As Single = sectionFactory.UniversalSection(currentPortalWallColumnSection.SectionName).SectionDepth_mm / 2
              Dim currentMaximumRailSheetingDimension_mm As Double = RailMaximumSheetingDimension_mm(currentPortalWallColumnSection.MemberId)
              If currentMaximumRailSheetingDimension_mm = Double.MinValue Then
                currentMaximumRailSheetingDimension_mm = destinationObject.BuildingDimensions.WallFace3SheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              End If
              Dim currentWallSheetingDimension_mm As Double = CSng(currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm)

              Dim currentRoofCladdingDimension_mm As Double = currentBuildingDimensionsFrame.RoofCladdingThickness_mm + currentRoofSheetingDimension_mm + currentHalfRafterSectionDepth_mm

              Dim currentWallCladdingDimension_mm As Double = currentBuildingDimensionsFrame.WallFace3CladdingThickness_mm + currentWallSheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              ' Duo pitched is passed so the apex adds only the roof offset.
              Dim currentApexHeight As Single = ApexHeightFromRafterSlopeTop_mm(currentRoofSectionDepth_mm, BuildingDimensions.RoofTypes.DuoPitched, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm)

              currentBuildingDimensionsFrame.OuterWallColumnSectionName = currentPortalWallColumnSection.SectionName
              currentBuildingDimensionsFrame.WallFace3SheetingDimension_mm = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm
              ' Do not override if this frame is a pitched bay (2 pitches per frame), and the other pitch is higher.
              If currentApexHeight > currentBuildingDimensionsFrame.ApexHeight_mm Then
                currentBuildingDimensionsFrame.ApexHeight_mm = currentApexHeight
                currentBuildingDimensionsFrame.RoofRafterSectionName = .SectionName
                currentBuildingDimensionsFrame.RoofSheetingDimension_mm = currentRoofSheetingDimension_mm
                currentBuildingDimensionsFrame.WallHeight_mm = WallHeightFromColumnTop_mm(currentPortalWallColumnSection.MaximumZCoordinate_mm, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm, currentHalfRafterSectionDepth_mm, currentHalfWallHeightColumnSectionDepth_mm)
                currentBuildingDimensionsFrame.GableHeight_mm = currentBuildingDimensionsFrame.WallHeight_mm
              End If
              currentBuildingDimensionsFrame.HippedRoofPitch_degrees = .Pitch_degrees
              currentBuildingDimensionsFrame.Origin_mm = New Drawing.Point3DF(portalGridLine.DistanceAlongBuilding_mm, Math.Min(.StartCoordinates_mm.y, .EndCoordinates_mm.y), 0)
            ' Contributes nothing to the frame.
            Case Rafter.MemberTypes.FlatCentralRafter
            ' Fills the inner side like the RH case, then closes the frame marked as hipped.
            Case Rafter.MemberTypes.FlatRHRafter
              'Get the required data first (Roof Section Size and Wall Column Data)
              Dim currentRoofSectionDepth_mm As Single = .MaximumZCoordinate_mm
              Dim currentHalfRafterSectionDepth_mm As Single = sectionFactory.UniversalSection(.SectionName).SectionDepth_mm / 2
              Dim currentMaximumSheetingDimension_mm As Double = PurlinMaximumSheetingDimension_mm(.MemberId)
              If currentMaximumSheetingDimension_mm = Double.MinValue Then
                currentMaximumSheetingDimension_mm = MaximumCladdingDimension_mm(.MemberId)
                If currentMaximumSheetingDimension_mm = Double.MinValue Then currentMaximumSheetingDimension_mm = 0
                currentMaximumSheetingDimension_mm += currentHalfRafterSectionDepth_mm
              End If
              currentRoofSheetingDimension_mm = currentMaximumSheetingDimension_mm - currentHalfRafterSectionDepth_mm
              Dim currentPortalWallColumnSection As Column = _frameGeometry.ColumnList.Item(.StartCoordinates_mm.x, .StartCoordinates_mm.y)
              Dim currentHalfWallHeightColumnSectionDepth_mm As Single = sectionFactory.UniversalSection(currentPortalWallColumnSection.SectionName).SectionDepth_mm / 2
              Dim currentMaximumRailSheetingDimension_mm As Double = RailMaximumSheetingDimension_mm(currentPortalWallColumnSection.MemberId)
              If currentMaximumRailSheetingDimension_mm = Double.MinValue Then
                currentMaximumRailSheetingDimension_mm = destinationObject.BuildingDimensions.WallFace1SheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm
              End If
              Dim currentWallSheetingDimension_mm As Double = CSng(currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm)

              Dim currentRoofCladdingDimension_mm As Double = currentBuildingDimensionsFrame.RoofCladdingThickness_mm + currentRoofSheetingDimension_mm + currentHalfRafterSectionDepth_mm

              Dim currentWallCladdingDimension_mm As Double = currentBuildingDimensionsFrame.WallFace1CladdingThickness_mm + currentWallSheetingDimension_mm + currentHalfWallHeightColumnSectionDepth_mm

              Dim currentApexHeight As Single = ApexHeightFromRafterSlopeTop_mm(currentRoofSectionDepth_mm, BuildingDimensions.RoofTypes.DuoPitched, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm)

              currentBuildingDimensionsFrame.InnerWallColumnSectionName = currentPortalWallColumnSection.SectionName
              currentBuildingDimensionsFrame.WallFace1SheetingDimension_mm = currentMaximumRailSheetingDimension_mm - currentHalfWallHeightColumnSectionDepth_mm
              ' Do not override if this frame is a pitched bay (2 pitches per frame), and the other pitch is higher.
              If currentApexHeight > currentBuildingDimensionsFrame.ApexHeight_mm Then
                currentBuildingDimensionsFrame.ApexHeight_mm = currentApexHeight
                currentBuildingDimensionsFrame.RoofRafterSectionName = .SectionName
                currentBuildingDimensionsFrame.RoofSheetingDimension_mm = currentRoofSheetingDimension_mm
                currentBuildingDimensionsFrame.WallHeight_mm = WallHeightFromColumnTop_mm(currentPortalWallColumnSection.MaximumZCoordinate_mm, .Pitch_degrees, currentRoofCladdingDimension_mm, currentWallCladdingDimension_mm, currentHalfRafterSectionDepth_mm, currentHalfWallHeightColumnSectionDepth_mm)
                currentBuildingDimensionsFrame.GableHeight_mm = currentBuildingDimensionsFrame.WallHeight_mm
              End If
              currentBuildingDimensionsFrame.HippedRoofPitch_degrees = .Pitch_degrees
              ' Flat LH/RH pairs are the only source of hipped frames in this loop.
              currentBuildingDimensionsFrame.RoofType = BuildingDimensions.RoofTypes.Hipped
              currentBuildingDimensionsFrame.Width_mm = .MaximumYCoordinate_mm - currentBuildingDimensionsFrame.Origin_mm.Y
              framesByBuilding.Add(currentBuildingDimensionsFrame)
              currentBuildingDimensionsFrame = New BuildingDimensionsFrame
            ' Only MansardRHRafter1 records anything. It adds the current frame marked as mansard
            ' with no dimensions set, and the other three mansard cases are empty.
            Case Rafter.MemberTypes.MansardLHRafter1
            Case Rafter.MemberTypes.MansardLHRafter2
            Case Rafter.MemberTypes.MansardRHRafter1
              currentBuildingDimensionsFrame.RoofType = BuildingDimensions.RoofTypes.Mansard
              framesByBuilding.Add(currentBuildingDimensionsFrame)
              currentBuildingDimensionsFrame = New BuildingDimensionsFrame
            Case Rafter.MemberTypes.MansardRHRafter2
          End Select
        End With
      Next
      ' After each grid line, this keeps the highest frame count, stores the grid line's frames
      ' and starts a new list.
      maxFramesPerSpan = Math.Max(maxFramesPerSpan, framesByBuilding.Count)
      gridLinesByFrame.Add(framesByBuilding)
      framesByBuilding = New ArrayList
    Next

    ' Every grid line must produce the same number of frames; counts of 2, 2 and 1, for example,
    ' abort. An early return leaves the header fields and time stamps already written to
    ' destinationObject.
    For Each framesByBuilding In gridLinesByFrame
      If framesByBuilding.Count <> maxFramesPerSpan Then
        Return "Import Aborted: Irregular number of bays not currently supported!"
      End If
    Next
    ' Needs at least one grid line holding at least one frame. The width of the first frame on the
    ' first grid line is the reference width.
    Dim firstBuildingDimensionsFrameSpan As ArrayList = CType(gridLinesByFrame.Item(0), ArrayList)
    currentBuildingDimensionsFrame = CType(firstBuildingDimensionsFrameSpan.Item(0), BuildingDimensionsFrame)
    Dim firstFrameWidth As Single = currentBuildingDimensionsFrame.Width_mm
    ' Widths are compared exactly against that single reference. Every frame on every grid line
    ' must match it, not just frames at the same index.
    For frameIndex As Integer = 0 To maxFramesPerSpan - 1
      For Each framesByBuilding In gridLinesByFrame
        currentBuildingDimensionsFrame = framesByBuilding.Item(frameIndex)
        If currentBuildingDimensionsFrame.Width_mm <> firstFrameWidth Then
          Return "Import Aborted: Irregular frame sizes not currently supported!"
        End If
      Next
    Next

    ' These are not reset between frame indices. A value found for one index carries into the next
    ' unless something overwrites it.
    Dim currentRoofType As BuildingDimensions.RoofTypes
    Dim singleRoofPitch As Single = 0
    Dim roofPitchFace3 As Single = 0
    Dim roofPitchFace1 As Single = 0
    Dim hippedRoofPitch As Single = 0
    ' For each frame index, the grid lines are scanned and the last grid line's frame decides the
    ' type. A hipped frame stops the scan at once and keeps the hipped result.
    For frameIndex As Integer = 0 To maxFramesPerSpan - 1
      For Each framesByBuilding In gridLinesByFrame
        currentBuildingDimensionsFrame = framesByBuilding.Item(frameIndex)
        With currentBuildingDimensionsFrame
          Select Case .RoofType
            Case BuildingDimensions.RoofTypes.DuoPitched
              ' If both pitches lie between 0 and 5 degrees inclusive, the frame is flat with
              ' sharp eaves and the face 3 pitch becomes the single pitch. For example, 3 and 4
              ' give flat, while 3 and 7 stay duo pitched.
              If .Face3RoofPitch_degrees >= 0 AndAlso .Face3RoofPitch_degrees <= 5 AndAlso .Face1RoofPitch_degrees >= 0 AndAlso .Face1RoofPitch_degrees <= 5 Then
                currentRoofType = BuildingDimensions.RoofTypes.FlatWithSharpEaves
                singleRoofPitch = .Face3RoofPitch_degrees
              Else
                currentRoofType = BuildingDimensions.RoofTypes.DuoPitched
                roofPitchFace3 = .Face3RoofPitch_degrees
                roofPitchFace1 = .Face1RoofPitch_degrees
              End If
            Case BuildingDimensions.RoofTypes.Hipped
              currentRoofType = BuildingDimensions.RoofTypes.Hipped
              hippedRoofPitch = .HippedRoofPitch_degrees
            Case BuildingDimensions.RoofTypes.MonoPitched
              currentRoofType = BuildingDimensions.RoofTypes.MonoPitched
              singleRoofPitch = .RoofPitch_degrees
            Case BuildingDimensions.RoofTypes.Mansard
              currentRoofType = BuildingDimensions.RoofTypes.Mansard
          End Select
          If .RoofType = BuildingDimensions.RoofTypes.Hipped Then Exit For
        End With
      Next

      ' Every frame at this index then takes the same type and all four pitch fields, including
      ' any pitches left over from earlier indices.
      For Each framesByBuilding In gridLinesByFrame
        currentBuildingDimensionsFrame = framesByBuilding.Item(frameIndex)
        With currentBuildingDimensionsFrame
          .RoofType = currentRoofType
          .RoofPitch_degrees = singleRoofPitch
          .Face1RoofPitch_degrees = roofPitchFace1
          .Face3RoofPitch_degrees = roofPitchFace3
          .HippedRoofPitch_degrees = hippedRoofPitch
        End With
      Next
    Next

    ' A mansard or hipped result ends the import here with a message, after the building-wide
    ' header has been written.
    If currentRoofType = BuildingDimensions.RoofTypes.Mansard Then
      Return "Import Aborted: Mansard roof types not currently supported!"
    ElseIf currentRoofType = BuildingDimensions.RoofTypes.Hipped Then
      Return "Import Aborted: Hipped roof types not fully tested!"
    ElseIf currentRoofType = BuildingDimensions.RoofTypes.MonoPitched Then
      'Might have line to identify which frame(s) has a monopitch (portal transfer format can produce monopitch frames)!
    End If
    ' Each frame on the first grid line now holds the type decided for its index. If any index
    ' ended with a type other than the last one found, the import aborts.
    For Each currentBuildingDimensionsFrame In CType(gridLinesByFrame.Item(0), ArrayList)
      If currentBuildingDimensionsFrame.RoofType <> currentRoofType Then
        'Accommodating this could proove to be complicated!
        Return "Import Aborted: Multiple roof types not currently supported!"
      End If
    Next

    ' Distinct jack rafter start Y values, each marking a line across the building. When the roof
    ' is hipped, they size the across-building bays.
    Dim hipRafterLineList As New ArrayList
    If currentRoofType = BuildingDimensions.RoofTypes.Hipped Then
      For Each framesByBuilding In gridLinesByFrame
        currentBuildingDimensionsFrame = CType(framesByBuilding.Item(0), BuildingDimensionsFrame)
        For Each portalJackRafter As JackRafter In _frameGeometry.JackRafterList
          With portalJackRafter
            ' A jack rafter counts only when it lies wholly between the frame's origin X and
            ' origin X plus width.
            If .MinimumXCoordinate_mm >= currentBuildingDimensionsFrame.Origin_mm.X AndAlso .MaximumXCoordinate_mm <= currentBuildingDimensionsFrame.Origin_mm.X + currentBuildingDimensionsFrame.Width_mm Then
              Dim hipCoordinate As Single = .StartCoordinates_mm.y
              ' Contains compares the boxed Single values, so only exact duplicates are skipped.
              If Not hipRafterLineList.Contains(hipCoordinate) Then hipRafterLineList.Add(hipCoordinate)
            End If
          End With
        Next
      Next
    End If

    'Determine Portal Building Parameters
    Dim gableFacesX As Single = _frameGeometry.GridLineList.Item(_frameGeometry.GridLineList.Count - 1).DistanceAlongBuilding_mm
    ' gableFacesX is the last grid line's distance. gableFacesY is the far edge of the last frame
    ' on the first grid line; for example, origin Y 15000 with width 15000 gives 30000.
    Dim gableFacesY As Single
    currentBuildingDimensionsFrame = CType(gridLinesByFrame.Item(0), ArrayList).Item(CType(gridLinesByFrame.Item(0), ArrayList).Count - 1)
    gableFacesY = currentBuildingDimensionsFrame.Origin_mm.Y + currentBuildingDimensionsFrame.Width_mm
    ' Building-wide values come from the first frame of whichever grid line has the highest apex.
    ' The comparison is strict, so on a tie the earlier grid line is kept.
    Dim portalApexHeight As Single = 0
    Dim portalRoofSectionName As String
    Dim portalWallHeight As Single
    Dim portalGableHeight As Single
    Dim portalWallSectionName As String
    Dim portalGableSectionName As String
    Dim portalFace1Length As Single
    Dim portalFace2Length As Single
    Dim portalFace3Length As Single
    Dim portalFace4Length As Single
    Dim lengthOfFaces1And3 As Single
    Dim lengthOfFaces2And4 As Single
    For Each framesByBuilding In gridLinesByFrame
      currentBuildingDimensionsFrame = CType(framesByBuilding.Item(0), BuildingDimensionsFrame)
      With currentBuildingDimensionsFrame
        If .ApexHeight_mm > portalApexHeight Then
          ' Also overwrites currentRoofType and currentRoofSheetingDimension_mm with that frame's
          ' values, and the later section-depth limit reads them.
          currentRoofType = .RoofType
          portalApexHeight = .ApexHeight_mm
          portalRoofSectionName = .RoofRafterSectionName
          currentRoofSheetingDimension_mm = .RoofSheetingDimension_mm
          portalWallHeight = .WallHeight_mm
          portalGableHeight = .GableHeight_mm
          portalWallSectionName = .OuterWallColumnSectionName
          portalGableSectionName = .InnerWallColumnSectionName

          'This assumes that the wallsheeting dimensions are the same down the building length
          Dim initialBuildingDimensionsFrame As BuildingDimensionsFrame = CType(framesByBuilding.Item(maxFramesPerSpan - 1), BuildingDimensionsFrame)
          ' Face 1 sheeting is taken from the last frame on the grid line; faces 2, 3 and 4 come
          ' from the first frame.
          portalFace1Length = initialBuildingDimensionsFrame.WallFace1SheetingDimension_mm
          portalFace2Length = .WallFace2SheetingDimension_mm
          portalFace3Length = .WallFace3SheetingDimension_mm
          portalFace4Length = .WallFace4SheetingDimension_mm
          ' Half the outer wall column depth is added at both ends of both building lengths.
          Dim wallColumnHalfDepth As Single = sectionFactory.UniversalSection(.OuterWallColumnSectionName).SectionDepth_mm / 2
          ' For example, a grid span of 30000, a half column depth of 200, face 2 and 4 sheeting
          ' of 100 and cladding thickness of 50 give 30000 + 350 + 350 = 30700.
          lengthOfFaces1And3 = gableFacesX + (wallColumnHalfDepth + portalFace2Length + .WallFace2CladdingThickness_mm) + (wallColumnHalfDepth + portalFace4Length + .WallFace4CladdingThickness_mm)
          lengthOfFaces2And4 = gableFacesY + (wallColumnHalfDepth + portalFace1Length + .WallFace1CladdingThickness_mm) + (wallColumnHalfDepth + portalFace3Length + .WallFace3CladdingThickness_mm)
        End If
      End With
    Next

    'Apply/Copy values into the BuildingDimensions 
    With destinationObject.BuildingDimensions
      ' UpdateFrames is called only after every dimension in this block has been assigned.
      .RoofType = currentRoofType
      .LengthOfFaces1And3_mm = lengthOfFaces1And3
      .LengthOfFaces2And4_mm = lengthOfFaces2And4
      .ApexHeight_mm = portalApexHeight
      .NumberOfFrames = maxFramesPerSpan
      .RoofPitch_degrees = singleRoofPitch ' only relevant for flat and monopitch roofs.
      .Face1RoofPitch_degrees = roofPitchFace1
      .Face3RoofPitch_degrees = roofPitchFace3
      .HippedRoofPitch_degrees = hippedRoofPitch
      .RoofSheetingDimension_mm = currentRoofSheetingDimension_mm
      .RoofRafterSectionName = portalRoofSectionName
      .WallHeight_mm = portalWallHeight
      .GableHeight_mm = portalGableHeight
      .OuterWallColumnSectionName = portalWallSectionName
      .InnerWallColumnSectionName = portalGableSectionName
      .WallFace1SheetingDimension_mm = portalFace1Length
      .WallFace2SheetingDimension_mm = portalFace2Length
      .WallFace3SheetingDimension_mm = portalFace3Length
      .WallFace4SheetingDimension_mm = portalFace4Length
      .UpdateFrames()

      ' Update the General Bays.
      .BuildingBays.NumberOfBaysAlongTheBuilding = _frameGeometry.GridLineList.Count - 1
      ' Runs after the count is set and before any bay is indexed, and the sizing loop below
      ' relies on that order.
      .BuildingBays.UpdateBaysAlongTheBuilding()
      Dim currentGridLine As GridLine
      Dim nextGridLine As GridLine
      currentGridLine = CType(_frameGeometry.GridLineList.Item(0), GridLine)
      For frameIndex As Integer = 1 To _frameGeometry.GridLineList.Count - 1
        nextGridLine = CType(_frameGeometry.GridLineList.Item(frameIndex), GridLine)
        .BuildingBays.AlongTheBuildingBays.Item(frameIndex - 1).BaySize_mm = nextGridLine.DistanceAlongBuilding_mm - currentGridLine.DistanceAlongBuilding_mm
        currentGridLine = nextGridLine
      Next

      ' For hipped roofs, the across bays are sized from the hip line coordinates in the order
      ' they were collected. Each size is the gap from the previous line, starting at 0. Lines at
      ' 4000 and 11000, for example, give 3 bays, with sizes 4000 and 7000 set here.
      If currentRoofType = BuildingDimensions.RoofTypes.Hipped Then
        .BuildingBays.NumberOfBaysAcrossTheBuilding = hipRafterLineList.Count + 1
        .BuildingBays.UpdateBaysAcrossTheBuilding()
        Dim currentHipCoordinate As Single = 0
        For hipRafterIndex As Integer = 0 To hipRafterLineList.Count - 1
          .BuildingBays.AcrossTheBuildingBays.Item(hipRafterIndex).BaySize_mm = CType(hipRafterLineList.Item(hipRafterIndex), Single) - currentHipCoordinate
          currentHipCoordinate = CType(hipRafterLineList.Item(hipRafterIndex), Single)
        Next
      End If

      'Update and duplicate BuildingBays - required to make sure there are enough bays
      .UpdateAndDuplicateGeneralBays()

      'Update bay supports
      .UpdateBaySupports()
    End With

    ' Building loads map across unchanged, with the imposed load becoming the unfactored
    ' superimposed load.
    With destinationObject.GeneralLoads
      .UnfactoredDeadLoad_kNm2 = _general.BuildingLoads.DeadLoad_kNm2
      .UnfactoredServiceLoad_kNm2 = _general.BuildingLoads.ServiceLoad_kNm2
      .UnfactoredSuperimposedLoad_kNm2 = _general.BuildingLoads.ImposedLoad_kNm2
    End With

    ' Site details and the basic wind and snow values are copied field by field.
    With destinationObject.Site
      .Postcode = _general.SiteDetails.PostCode
      .GridReference = _general.SiteDetails.OrdnanceSurveyReference
      .Location = _general.SiteDetails.Location
      .SiteAltitude_m = _general.SiteDetails.Altitude_m
      .BasicWindSpeed_Vb_ms = _general.BasicWindData.BasicWindSpeedVb_ms
      .BasicSnowLoad_Sb_kNm2 = _general.BasicSnowData.BasicSnowLoad_kNm2
    End With

    ' If purlins exist, the roof sheeting dimension used for offsets is their largest sheeting
    ' dimension as it is. Otherwise it is the largest rafter cladding dimension or, failing that,
    ' the project's roof sheeting dimension, plus half the roof rafter depth. For example, no
    ' purlins, cladding of 150 and a rafter 533 deep give 416.5.
    Dim halfRoofSectionDepth As Single = sectionFactory.UniversalSection(portalRoofSectionName).SectionDepth_mm / 2
    Dim roofSheetingDimension As Double = PurlinMaximumSheetingDimension_mm()
    If roofSheetingDimension = Double.MinValue Then
      roofSheetingDimension = MaximumCladdingDimension_mm()
      If roofSheetingDimension = Double.MinValue Then roofSheetingDimension = destinationObject.BuildingDimensions.RoofSheetingDimension_mm
      roofSheetingDimension += halfRoofSectionDepth
    End If

    ' The purlin set-up runs only when restraints or purlins exist; otherwise the method goes
    ' straight to success.
    If _restraintList.Count > 0 OrElse _purlinList.Count > 0 Then
      Dim importedPurlinsSystemTypes As BayPurlin.SystemTypes
      Dim importedPurlinsOverlap As Boolean
      Dim importedPurlinLayoutOverride As Boolean
      Dim importedPurlinOverrideSectionSelection As Boolean
      ' The system type starts as single-span lengths. It becomes single-span sleeved when any
      ' member's list has more than one sleeve, and double-span sleeved when any purlin rests on
      ' more than one support, which ends the search.
      If _purlinList.Count > 0 Then
        importedPurlinsSystemTypes = BayPurlin.SystemTypes.SingleSpanLengths
        For Each currentMemberPurlinList As MemberPurlinList In _purlinList
          If currentMemberPurlinList.Sleeves.Count > 1 Then importedPurlinsSystemTypes = BayPurlin.SystemTypes.SingleSpanSleeved
          For Each currentPurlin As Purlin In currentMemberPurlinList.Purlins
            If currentPurlin.SupportMembers.Count > 1 Then importedPurlinsSystemTypes = BayPurlin.SystemTypes.DoubleSpanSleeved
            If importedPurlinsSystemTypes = BayPurlin.SystemTypes.DoubleSpanSleeved Then Exit For
          Next
          If importedPurlinsSystemTypes = BayPurlin.SystemTypes.DoubleSpanSleeved Then Exit For
        Next
        importedPurlinsOverlap = False
        importedPurlinLayoutOverride = False
        importedPurlinOverrideSectionSelection = False
      Else
        ' With restraints but no purlins, the defaults are double-span sleeved, with overlap,
        ' layout override and section override all switched on.
        importedPurlinsSystemTypes = BayPurlin.SystemTypes.DoubleSpanSleeved
        importedPurlinsOverlap = True
        importedPurlinLayoutOverride = True
        importedPurlinOverrideSectionSelection = True
      End If

      ' Position is measured eaves to apex on the slope. Deflection limits and the minimum span
      ' come from application settings, with 180, 150 and 6100 passed as the defaults.
      Dim importedPurlinsPositionFrom As BayPurlin.DistanceFromTypes = BayPurlin.DistanceFromTypes.EavesToApexOnSlope
      Dim importedPurlinsDeflectionLimit_Downward As Integer = CInt(ApplicationSettings.SharedInstance("DeflectionLimit_Downward", "180").Value)
      Dim importedPurlinsDeflectionLimit_Upward As Integer = CInt(ApplicationSettings.SharedInstance("DeflectionLimit_Upward", "150").Value)
      Dim importedPurlinRestrictedSelection As Boolean = True
      Dim minSpanSectionSelection As Boolean = True
      Dim minSpanSectionValue As Single = CType(ApplicationSettings.SharedInstance("MinimumSpanForP3xxSections_mm", "6100").Value, Single)

      ' Deepest multibeam section depth that fits under the roof sheeting dimension.
      ' Integer.MinValue means no section has fitted yet.
      Dim deepestImportedSectionDepth As Integer = Integer.MinValue
      'first sort out which sections CAN be looked at at all!
      For Each buildingBay As Bay In destinationObject.BuildingDimensions.BuildingBays.AlongTheBuildingBays
        ' Any along-building bay shorter than the minimum span switches the flag off. Bays of 6000
        ' and 7500 with a minimum of 6100, for example, switch it off.
        If buildingBay.BaySize_mm < minSpanSectionValue Then
          'some section selection will be entirely turned off!
          minSpanSectionSelection = False
          Exit For
        End If
      Next
      ' Across the building
      If minSpanSectionSelection AndAlso currentRoofType = BuildingDimensions.RoofTypes.Hipped Then
        For Each buildingBay As Bay In destinationObject.BuildingDimensions.BuildingBays.AcrossTheBuildingBays
          If buildingBay.BaySize_mm < minSpanSectionValue Then
            'some section selection will be entirely turned off!
            minSpanSectionSelection = False
            Exit For
          End If
        Next
      End If

      ' With the flag off, only sections shallower than 300 are considered. A section qualifies
      ' when its depth is below currentRoofSheetingDimension_mm, and the deepest qualifying one
      ' wins. For example, sheeting of 260 and depths of 142, 172, 202, 232 and 262 give 232.
      For Each portalSection As Sections.MultibeamSection In sectionFactory.MultibeamSectionsSortedByWeight
        With portalSection
          Dim currentSectionDepth As Integer = .SectionDepth_mm
          If minSpanSectionSelection OrElse currentSectionDepth < 300 Then
            If currentSectionDepth < currentRoofSheetingDimension_mm AndAlso currentSectionDepth > deepestImportedSectionDepth Then
              deepestImportedSectionDepth = currentSectionDepth
            End If
          End If
        End With
      Next
      ' With no fitting section, the depth falls back to 235.
      If deepestImportedSectionDepth = Integer.MinValue Then deepestImportedSectionDepth = 235 'close enough for guessing


      ' The proposed settings go to subscribers, who may change them. If Handled is false
      ' afterwards, the method returns "Import Cancelled" and no purlin is placed.
      Dim overridePurlinsEventArgs As New RequestingImportedPurlinSettingsEventArgs(importedPurlinsSystemTypes, importedPurlinLayoutOverride, importedPurlinsPositionFrom, importedPurlinsDeflectionLimit_Downward, importedPurlinsDeflectionLimit_Upward, importedPurlinOverrideSectionSelection, importedPurlinRestrictedSelection, deepestImportedSectionDepth, minSpanSectionSelection, importedPurlinsOverlap)
      OnRequestingImportedPurlinSettings(overridePurlinsEventArgs)
      If overridePurlinsEventArgs.Handled Then
        ' The handler's values replace the proposals before any frame is processed.
        importedPurlinsSystemTypes = overridePurlinsEventArgs.ImportedPurlinsSystemType
        importedPurlinLayoutOverride = overridePurlinsEventArgs.OverrideImportedPurlinLayout
        importedPurlinsPositionFrom = overridePurlinsEventArgs.ImportedPurlinsPositionFrom
        importedPurlinsDeflectionLimit_Downward = overridePurlinsEventArgs.ImportedPurlinsDeflectionLimit_Downward
        importedPurlinsDeflectionLimit_Upward = overridePurlinsEventArgs.ImportedPurlinsDeflectionLimit_Upward
        importedPurlinOverrideSectionSelection = overridePurlinsEventArgs.OverrideImportedPurlinSections
        importedPurlinRestrictedSelection = overridePurlinsEventArgs.RestrictSectionSelection
        deepestImportedSectionDepth = overridePurlinsEventArgs.RestrictToSectionDepth

        ' Purlins are placed frame by frame using the project's building dimension frames. Each
        ' frame gathers run positions in separate top lists, from purlins, and bottom lists, from
        ' restraints.
        For Each portalBuildingDimensionsFrame As BuildingDimensionsFrame In destinationObject.BuildingDimensions.BuildingDimensionsFrames
          Dim frameBuildingBays As BuildingBays = portalBuildingDimensionsFrame.BuildingBays
          ' Becomes true once any purlin is placed directly into a bay of this frame. When it is
          ' true, restraint-derived runs are not added for the frame.
          Dim portalPurlinsImported As Boolean = False

          ' Parallel lists: entry i of each position and overlap list belongs to entry i of its
          ' sheet-length list.
          Dim topPurlinLB_mmList As New ArrayList
          Dim topPurlinPositionList As New ArrayList
          Dim topPurlinOverlapList As New ArrayList
          Dim bottomPurlinLB_mmList As New ArrayList
          Dim bottomPurlinPositionList As New ArrayList
          Dim bottomPurlinOverlapList As New ArrayList
          For Each currentBay As Bay In frameBuildingBays.AlongTheBuildingBays

            For Each portalRafter As Rafter In _frameGeometry.RafterList
              With portalRafter
                ' A rafter belongs to the bay when its start X is within 2 mm of the bay origin X.
                ' Both of its ends must also lie between the bay origin Y and the frame's far
                ' edge, each with a 1 mm tolerance.
                If Math.Abs(.StartCoordinates_mm.x - currentBay.BayOrigin_mm.X) < 2 AndAlso .StartCoordinates_mm.y >= currentBay.BayOrigin_mm.Y - 1 AndAlso .StartCoordinates_mm.y <= portalBuildingDimensionsFrame.Origin_mm.Y + portalBuildingDimensionsFrame.Width_mm + 1 AndAlso .EndCoordinates_mm.y >= currentBay.BayOrigin_mm.Y - 1 AndAlso .EndCoordinates_mm.y <= portalBuildingDimensionsFrame.Origin_mm.Y + portalBuildingDimensionsFrame.Width_mm + 1 Then
                  'Retrieve value for the by-frame basis
                  For Each portalPurlinList As MemberPurlinList In PurlinList
                    For Each portalPurlin As Purlin In portalPurlinList.Purlins
                      ' Purlins are matched by reference. A left-hand rafter must be the purlin's
                      ' start support, and a right-hand rafter must be its end support.
                      If (portalRafter.BayPosition = BayPurlin.BayPositions.LeftHand AndAlso portalPurlin.PurlinStartSupportMember Is portalRafter) OrElse (portalRafter.BayPosition = BayPurlin.BayPositions.RightHand AndAlso portalPurlin.PurlinEndSupportMember Is portalRafter) Then

                        ' Under layout override, only distinct sheet-line positions are collected
                        ' for rafters. Runs are built from those positions after every bay has
                        ' been scanned.
                        If importedPurlinLayoutOverride Then
                          ' A purlin with any stay members counts as overlapping.
                          Dim overlapping As Boolean = portalPurlin.StayMembers.Count > 0
                          Dim currentPurlin As New Drawing.Line3DR(portalRafter.StartCoordinates_mm.ToPoint3DR, portalRafter.EndCoordinates_mm.ToPoint3DR)
                          Dim currentSlope As Double = currentPurlin.AbsYZSlope_radiansR
                          ' Moves the position from the purlin's own sheeting dimension to the
                          ' common roof sheeting dimension along the slope. On the left hand it
                          ' adds and then subtracts sin(slope) × dimension; the right hand does
                          ' the reverse. For example, at 6° with a purlin at 400 and a roof at
                          ' 380, the left hand gives Y + 41.81 − 39.72 = Y + 2.09.
                          Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, portalPurlin.SheetingDimension_mm)
                          Dim currentSheetLength As Double
                          If portalRafter.BayPosition = BayPurlin.BayPositions.LeftHand Then
                            currentSheetLength = portalPurlin.StartCoordinates_mm.y + offset
                          Else
                            currentSheetLength = portalPurlin.StartCoordinates_mm.y - offset
                          End If
                          offset = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                          If portalRafter.BayPosition = BayPurlin.BayPositions.LeftHand Then
                            currentSheetLength -= offset
                          Else
                            currentSheetLength += offset
                          End If

                          ' Rounding to three decimals through a string lets Contains treat nearly
                          ' equal positions as the same. Both the format and the parse use the
                          ' current culture.
                          currentSheetLength = CDbl(String.Format("{0:0.000}", currentSheetLength))
                          If Not topPurlinLB_mmList.Contains(currentSheetLength) Then
                            topPurlinLB_mmList.Add(currentSheetLength)
                            topPurlinOverlapList.Add(overlapping)
                            topPurlinPositionList.Add(portalRafter.BayPosition)
                          ElseIf overlapping Then
                            ' A repeated position can only switch its overlap flag on, never off.
                            topPurlinOverlapList.Item(topPurlinLB_mmList.IndexOf(currentSheetLength)) = overlapping
                          End If
                        Else
                          ' Without layout override, each matching purlin becomes a BayPurlin in
                          ' this bay. It keeps its member id, and it gets a double span when it
                          ' rests on more than one support.
                          Dim overlapping As Boolean = portalPurlin.StayMembers.Count > 0

                          Dim currentBayPurlin As New BayPurlin
                          With currentBayPurlin
                            .MemberID = portalPurlin.MemberId
                            .SystemType = importedPurlinsSystemTypes
                            If portalPurlin.SupportMembers.Count > 1 Then
                              .SpanType = BayPurlin.SpanTypes.DoubleSpan
                            Else
                              .SpanType = BayPurlin.SpanTypes.SingleSpan
                            End If
                            .InitialSpanType = .SpanType
                            .BayPosition = portalRafter.BayPosition
                            .DistanceFromType = importedPurlinsPositionFrom
                            .RestrictSectionSelection = importedPurlinRestrictedSelection
                            .DeflectionLimit_Downward = importedPurlinsDeflectionLimit_Downward
                            .DeflectionLimit_Upward = importedPurlinsDeflectionLimit_Upward
                            .RafterStay = overlapping
                          End With
                          ' Added before its position is checked, and removed again if
                          ' PositionFromY reports the position as invalid.
                          currentBay.BayPurlins.Add(currentBayPurlin)

                          With currentBayPurlin
                            Dim currentPurlin As New Drawing.Line3DR(portalRafter.StartCoordinates_mm.ToPoint3DR, portalRafter.EndCoordinates_mm.ToPoint3DR)
                            Dim currentSlope As Double = currentPurlin.AbsYZSlope_radiansR
                            Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, portalPurlin.SheetingDimension_mm)
                            Dim currentSheetLength As Double
                            If portalRafter.BayPosition = BayPurlin.BayPositions.LeftHand Then
                              currentSheetLength = portalPurlin.StartCoordinates_mm.y + offset
                            Else
                              currentSheetLength = portalPurlin.StartCoordinates_mm.y - offset
                            End If
                            offset = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                            If portalRafter.BayPosition = BayPurlin.BayPositions.LeftHand Then
                              currentSheetLength -= offset
                            Else
                              currentSheetLength += offset
                            End If

                            'set the initial purlin distance from value!
                            .DistanceFromValid = .PositionFromY(currentSheetLength)
                            ' The imported section's Mark4Reference is used when the multibeam
                            ' table holds it. For the depth limit, section override gives
                            ' deepestImportedSectionDepth. An unknown section gives the integer
                            ' read from the second to fourth characters of the reference;
                            ' otherwise the known section's depth is used.
                            If .DistanceFromValid Then
                              Dim replacementString As String = sectionFactory.MultibeamSections.Mark4Reference(portalPurlin.SectionSize.SectionName, True)
                              Dim replacementSection As Sections.MultibeamSection = sectionFactory.MultibeamSections.Item(replacementString)
                              If Not replacementSection Is Nothing Then
                                .SetSectionName(replacementString)
                              End If
                              If importedPurlinOverrideSectionSelection Then
                                .RestrictToSectionDepth = deepestImportedSectionDepth
                              ElseIf replacementSection Is Nothing Then
                                .RestrictToSectionDepth = CInt(replacementString.Substring(1, 3))
                              Else
                                .RestrictToSectionDepth = replacementSection.SectionDepth_mm
                              End If

                              ' Any valid placement marks this frame as having directly imported
                              ' purlins.
                              portalPurlinsImported = True
                            Else
                              'rafter is the wrong direction - remove it for the time being
                              currentBay.BayPurlins.Remove(currentBayPurlin)
                            End If
                          End With
                        End If
                      End If
                    Next
                  Next

                  ' Restraints whose start support member is this rafter feed the bottom list.
                  ' Torsional restraints count as overlapping.
                  For Each portalRestraintList As MemberRestraintList In RestraintList
                    For Each portalRestraint As Restraint In portalRestraintList.Restraints

                      If _frameGeometry.RafterList.Item(portalRestraint.StartSupportMemberId) Is portalRafter Then
                        Dim overlapping As Boolean = portalRestraint.RestraintType = Restraint.RestraintTypes.Torsional

                        Dim currentRestraint As New Drawing.Line3DR(portalRafter.StartCoordinates_mm.ToPoint3DR, portalRafter.EndCoordinates_mm.ToPoint3DR)
                        Dim currentSlope As Double = currentRestraint.AbsYZSlope_radiansR
                        Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                        Dim currentSheetLength As Double
                        ' The horizontal distance from the rafter start is cos(slope) × the
                        ' distance along the member. The offset sin(slope) × roof sheeting is then
                        ' taken off, and the result is applied toward the rafter's end Y. For
                        ' example, at 6° with 1500 along and sheeting of 380: 1491.78 − 39.72 =
                        ' 1452.06 from the start Y.
                        Dim highLength As Double = Math.Cos(currentSlope) * portalRestraint.DistanceAlongMember_mm
                        Dim lowLength As Double = highLength
                        If currentRestraint.StartPoint.Y > currentRestraint.EndPoint.Y Then
                          currentSheetLength = currentRestraint.StartPoint.Y - (lowLength - offset)
                        Else
                          currentSheetLength = currentRestraint.StartPoint.Y + (lowLength - offset)
                        End If

                        currentSheetLength = CDbl(String.Format("{0:0.000}", currentSheetLength))
                        If Not bottomPurlinLB_mmList.Contains(currentSheetLength) Then
                          bottomPurlinLB_mmList.Add(currentSheetLength)
                          bottomPurlinOverlapList.Add(overlapping)
                          bottomPurlinPositionList.Add(portalRafter.BayPosition)
                        ElseIf overlapping Then
                          bottomPurlinOverlapList.Item(bottomPurlinLB_mmList.IndexOf(currentSheetLength)) = overlapping
                        End If
                      End If
                    Next
                  Next
                End If
              End With
            Next

            ' Hip rakers are matched to the bay with the same position test as rafters, and their
            ' side comes from BayPositionAlong.
            For Each portalHipRaker As HipRaker In _frameGeometry.HipRakerList
              With portalHipRaker
                If Math.Abs(.StartCoordinates_mm.x - currentBay.BayOrigin_mm.X) < 2 AndAlso .StartCoordinates_mm.y >= currentBay.BayOrigin_mm.Y - 1 AndAlso .StartCoordinates_mm.y <= portalBuildingDimensionsFrame.Origin_mm.Y + portalBuildingDimensionsFrame.Width_mm + 1 AndAlso .EndCoordinates_mm.y >= currentBay.BayOrigin_mm.Y - 1 AndAlso .EndCoordinates_mm.y <= portalBuildingDimensionsFrame.Origin_mm.Y + portalBuildingDimensionsFrame.Width_mm + 1 Then
                  'TOP IMPORT

                  'Retrieve value for the by-frame basis
                  For Each portalPurlinList As MemberPurlinList In PurlinList
                    For Each portalPurlin As Purlin In portalPurlinList.Purlins
                      ' Only purlins whose start and end Y are equal are taken from hip rakers
                      ' here.
                      If portalPurlin.StartCoordinates_mm.y = portalPurlin.EndCoordinates_mm.y Then
                        ' Unlike rafters, hip raker purlins are always placed as BayPurlins, even
                        ' under layout override, and they set portalPurlinsImported.
                        If (.BayPositionAlong = BayPurlin.BayPositions.LeftHand AndAlso portalPurlin.PurlinStartSupportMember Is portalHipRaker) OrElse (.BayPositionAlong = BayPurlin.BayPositions.RightHand AndAlso portalPurlin.PurlinEndSupportMember Is portalHipRaker) Then
                          Dim overlapping As Boolean = portalPurlin.StayMembers.Count > 0
                          Dim currentBayPurlin As New BayPurlin
                          With currentBayPurlin
                            .MemberID = portalPurlin.MemberId
                            .SystemType = importedPurlinsSystemTypes
                            If portalPurlin.SupportMembers.Count > 1 Then
                              .SpanType = BayPurlin.SpanTypes.DoubleSpan
                            Else
                              .SpanType = BayPurlin.SpanTypes.SingleSpan
                            End If
                            .InitialSpanType = .SpanType
                            .BayPosition = portalHipRaker.BayPositionAlong
                            .DistanceFromType = importedPurlinsPositionFrom
                            .RestrictSectionSelection = importedPurlinRestrictedSelection
                            .DeflectionLimit_Downward = importedPurlinsDeflectionLimit_Downward
                            .DeflectionLimit_Upward = importedPurlinsDeflectionLimit_Upward
                            .RafterStay = overlapping
                          End With
                          currentBay.BayPurlins.Add(currentBayPurlin)

                          With currentBayPurlin
                            Dim currentPurlin As New Drawing.Line3DR(portalHipRaker.StartCoordinates_mm.ToPoint3DR, portalHipRaker.EndCoordinates_mm.ToPoint3DR)
                            Dim currentSlope As Double = currentPurlin.AbsYZSlope_radiansR
                            Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, portalPurlin.SheetingDimension_mm)
                            Dim currentSheetLength As Double
                            If portalHipRaker.BayPositionAlong = BayPurlin.BayPositions.LeftHand Then
                              currentSheetLength = portalPurlin.StartCoordinates_mm.y + offset
                            Else
                              currentSheetLength = portalPurlin.StartCoordinates_mm.y - offset
                            End If
                            offset = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                            If portalHipRaker.BayPositionAlong = BayPurlin.BayPositions.LeftHand Then
                              currentSheetLength -= offset
                            Else
                              currentSheetLength += offset
                            End If

                            'set the initial purlin distance from value!
                            .DistanceFromValid = .PositionFromY(currentSheetLength)
                            If .DistanceFromValid Then
                              Dim replacementString As String = sectionFactory.MultibeamSections.Mark4Reference(portalPurlin.SectionSize.SectionName, True)
                              Dim replacementSection As Sections.MultibeamSection = sectionFactory.MultibeamSections.Item(replacementString)
                              If Not replacementSection Is Nothing Then
                                .SetSectionName(replacementString)
                              End If
                              If importedPurlinOverrideSectionSelection Then
                                .RestrictToSectionDepth = deepestImportedSectionDepth
                              ElseIf replacementSection Is Nothing Then
                                .RestrictToSectionDepth = CInt(replacementString.Substring(1, 3))
                              Else
                                .RestrictToSectionDepth = replacementSection.SectionDepth_mm
                              End If

                              portalPurlinsImported = True
                            Else
                              'rafter is the wrong direction - remove it for the time being
                              currentBay.BayPurlins.Remove(currentBayPurlin)
                            End If
                          End With
                        End If
                      End If
                    Next
                  Next

                  For Each portalRestraintList As MemberRestraintList In RestraintList
                    For Each portalRestraint As Restraint In portalRestraintList.Restraints

                      ' Restraints on this hip raker feed the same bottom list as rafter
                      ' restraints, using the same offset arithmetic.
                      If _frameGeometry.HipRakerList.Item(portalRestraint.StartSupportMemberId) Is portalHipRaker Then
                        Dim overlapping As Boolean = portalRestraint.RestraintType = Restraint.RestraintTypes.Torsional

                        Dim currentRestraint As New Drawing.Line3DR(portalHipRaker.StartCoordinates_mm.ToPoint3DR, portalHipRaker.EndCoordinates_mm.ToPoint3DR)
                        Dim currentSlope As Double = currentRestraint.AbsYZSlope_radiansR
                        Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                        Dim currentSheetLength As Double
                        Dim highLength As Double = Math.Cos(currentSlope) * portalRestraint.DistanceAlongMember_mm
                        Dim lowLength As Double = highLength
                        If currentRestraint.StartPoint.Y > currentRestraint.EndPoint.Y Then
                          currentSheetLength = currentRestraint.StartPoint.Y - (lowLength - offset)
                        Else
                          currentSheetLength = currentRestraint.StartPoint.Y + (lowLength - offset)
                        End If

                        currentSheetLength = CDbl(String.Format("{0:0.000}", currentSheetLength))
                        If Not bottomPurlinLB_mmList.Contains(currentSheetLength) Then
                          bottomPurlinLB_mmList.Add(currentSheetLength)
                          bottomPurlinOverlapList.Add(overlapping)
                          bottomPurlinPositionList.Add(portalHipRaker.BayPositionAlong)
                        ElseIf overlapping Then
                          bottomPurlinOverlapList.Item(bottomPurlinLB_mmList.IndexOf(currentSheetLength)) = overlapping
                        End If
                      End If
                    Next
                  Next
                End If
              End With
            Next
          Next

          ' Runs are built from the collected top positions only under layout override. The
          ' ascending pass adds left-hand runs from the lowest Y and stops at the first right-hand
          ' position. The descending pass adds right-hand runs from the highest Y and stops at the
          ' first left-hand one.
          If importedPurlinLayoutOverride AndAlso topPurlinLB_mmList.Count > 0 Then
            ' The unsorted copy keeps the original order, so each sorted value can be mapped back
            ' to its position and overlap entries.
            Dim sortingList As ArrayList = CType(topPurlinLB_mmList.Clone, ArrayList)
            topPurlinLB_mmList.Sort()
            Dim sortedIndex As Integer = 0
            For spanIndex As Integer = 0 To topPurlinLB_mmList.Count - 1
              Dim purlinLB_mm As Double = CType(topPurlinLB_mmList.Item(spanIndex), Double)
              Dim unSortedIndex As Integer

              ' A linear search for the first equal value. Entries were stored only when not
              ' already present, so each value occurs once.
              For unSortedIndex = 0 To sortingList.Count - 1
                If CType(sortingList.Item(unSortedIndex), Double) = purlinLB_mm Then
                  Exit For
                End If
              Next

              Dim purlinPosition As BayPurlin.BayPositions = CType(topPurlinPositionList.Item(unSortedIndex), BayPurlin.BayPositions)
              If purlinPosition = BayPurlin.BayPositions.RightHand Then
                Exit For
              End If

              ' Every run is added to the first along-building bay's purlins, using the remaining
              ' number of bay spans from that list.
              Dim currentPurlins As BayPurlins = frameBuildingBays.AlongTheBuildingBays.Item(0).BayPurlins

              Dim spanType As BayPurlin.SpanTypes
              ' Single-span systems always get single spans. Other systems alternate double,
              ' single, double, and so on, starting with double in each pass. For example,
              ' left-hand positions 1200 and 3100 give double and then single.
              Select Case importedPurlinsSystemTypes
                Case BayPurlin.SystemTypes.SingleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths, BayPurlin.SystemTypes.SingleSpanLengths
                  spanType = BayPurlin.SpanTypes.SingleSpan
                Case Else
                  If sortedIndex Mod 2 = 0 Then
                    spanType = BayPurlin.SpanTypes.DoubleSpan
                  Else
                    spanType = BayPurlin.SpanTypes.SingleSpan
                  End If
                  sortedIndex += 1
              End Select
              Dim importedPurlinsOverlapTemp As Boolean = CType(topPurlinOverlapList.Item(unSortedIndex), Boolean)
              ' The returned BayPurlin is not used any further here.
              Dim currentPurlin As BayPurlin = frameBuildingBays.AlongTheBuildingBays.AddPurlinRunFromY(currentPurlins, importedPurlinsSystemTypes, currentPurlins.RemainingNumberOfBaySpans, spanType, purlinPosition, importedPurlinsPositionFrom, purlinLB_mm, importedPurlinRestrictedSelection, deepestImportedSectionDepth, importedPurlinsDeflectionLimit_Downward, importedPurlinsDeflectionLimit_Upward, importedPurlinsOverlapTemp)
            Next

            ' The counter restarts, so the right-hand side also begins with a double span.
            sortedIndex = 0
            ' For example, sorted Y values of 1200 (left), 3100 (left), 9000 (right) and 11000
            ' (right): this pass adds 11000 and then 9000, and stops at 3100.
            For spanIndex As Integer = topPurlinLB_mmList.Count - 1 To 0 Step -1
              Dim purlinLB_mm As Double = CType(topPurlinLB_mmList.Item(spanIndex), Double)
              Dim unSortedIndex As Integer

              For unSortedIndex = 0 To sortingList.Count - 1
                If CType(sortingList.Item(unSortedIndex), Double) = purlinLB_mm Then
                  Exit For
                End If
              Next

              Dim purlinPosition As BayPurlin.BayPositions = CType(topPurlinPositionList.Item(unSortedIndex), BayPurlin.BayPositions)
              If purlinPosition = BayPurlin.BayPositions.LeftHand Then
                Exit For
              End If

              Dim currentPurlins As BayPurlins = frameBuildingBays.AlongTheBuildingBays.Item(0).BayPurlins

              Dim spanType As BayPurlin.SpanTypes
              Select Case importedPurlinsSystemTypes
                Case BayPurlin.SystemTypes.SingleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths, BayPurlin.SystemTypes.SingleSpanLengths
                  spanType = BayPurlin.SpanTypes.SingleSpan
                Case Else
                  If sortedIndex Mod 2 = 0 Then
                    spanType = BayPurlin.SpanTypes.DoubleSpan
                  Else
                    spanType = BayPurlin.SpanTypes.SingleSpan
                  End If
                  sortedIndex += 1
              End Select
              Dim importedPurlinsOverlapTemp As Boolean = CType(topPurlinOverlapList.Item(unSortedIndex), Boolean)
              Dim currentPurlin As BayPurlin = frameBuildingBays.AlongTheBuildingBays.AddPurlinRunFromY(currentPurlins, importedPurlinsSystemTypes, currentPurlins.RemainingNumberOfBaySpans, spanType, purlinPosition, importedPurlinsPositionFrom, purlinLB_mm, importedPurlinRestrictedSelection, deepestImportedSectionDepth, importedPurlinsDeflectionLimit_Downward, importedPurlinsDeflectionLimit_Upward, importedPurlinsOverlapTemp)
            Next
          End If

          ' Restraint positions are used only when no purlin was placed directly for this frame.
          ' The rafter path under layout override never sets that flag. The two passes work as
          ' they do for the top list.
          If Not portalPurlinsImported AndAlso bottomPurlinLB_mmList.Count > 0 Then
            Dim sortingList As ArrayList = CType(bottomPurlinLB_mmList.Clone, ArrayList)

            bottomPurlinLB_mmList.Sort()
            Dim sortedIndex As Integer = 0
            For spanIndex As Integer = 0 To bottomPurlinLB_mmList.Count - 1
              Dim purlinLB_mm As Double = CType(bottomPurlinLB_mmList.Item(spanIndex), Double)
              Dim unSortedIndex As Integer

              For unSortedIndex = 0 To sortingList.Count - 1
                If CType(sortingList.Item(unSortedIndex), Double) = purlinLB_mm Then
                  Exit For
                End If
              Next

              Dim purlinPosition As BayPurlin.BayPositions = CType(bottomPurlinPositionList.Item(unSortedIndex), BayPurlin.BayPositions)
              If purlinPosition = BayPurlin.BayPositions.RightHand Then
                Exit For
              End If

              Dim currentPurlins As BayPurlins = frameBuildingBays.AlongTheBuildingBays.Item(0).BayPurlins

              Dim spanType As BayPurlin.SpanTypes
              Select Case importedPurlinsSystemTypes
                Case BayPurlin.SystemTypes.SingleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths, BayPurlin.SystemTypes.SingleSpanLengths
                  spanType = BayPurlin.SpanTypes.SingleSpan
                Case Else
                  If sortedIndex Mod 2 = 0 Then
                    spanType = BayPurlin.SpanTypes.DoubleSpan
                  Else
                    spanType = BayPurlin.SpanTypes.SingleSpan
                  End If
                  sortedIndex += 1
              End Select
              Dim importedPurlinsOverlapTemp As Boolean = CType(bottomPurlinOverlapList.Item(unSortedIndex), Boolean)
              Dim currentPurlin As BayPurlin = frameBuildingBays.AlongTheBuildingBays.AddPurlinRunFromY(currentPurlins, importedPurlinsSystemTypes, currentPurlins.RemainingNumberOfBaySpans, spanType, purlinPosition, importedPurlinsPositionFrom, purlinLB_mm, importedPurlinRestrictedSelection, deepestImportedSectionDepth, importedPurlinsDeflectionLimit_Downward, importedPurlinsDeflectionLimit_Upward, importedPurlinsOverlapTemp)
            Next

            sortedIndex = 0
            For spanIndex As Integer = bottomPurlinLB_mmList.Count - 1 To 0 Step -1
              Dim purlinLB_mm As Double = CType(bottomPurlinLB_mmList.Item(spanIndex), Double)
              Dim unSortedIndex As Integer

              For unSortedIndex = 0 To sortingList.Count - 1
                If CType(sortingList.Item(unSortedIndex), Double) = purlinLB_mm Then
                  Exit For
                End If
              Next

              Dim purlinPosition As BayPurlin.BayPositions = CType(bottomPurlinPositionList.Item(unSortedIndex), BayPurlin.BayPositions)
              If purlinPosition = BayPurlin.BayPositions.LeftHand Then
                Exit For
              End If

              Dim currentPurlins As BayPurlins = frameBuildingBays.AlongTheBuildingBays.Item(0).BayPurlins

              Dim spanType As BayPurlin.SpanTypes
              Select Case importedPurlinsSystemTypes
                Case BayPurlin.SystemTypes.SingleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths, BayPurlin.SystemTypes.SingleSpanLengths
                  spanType = BayPurlin.SpanTypes.SingleSpan
                Case Else
                  If sortedIndex Mod 2 = 0 Then
                    spanType = BayPurlin.SpanTypes.DoubleSpan
                  Else
                    spanType = BayPurlin.SpanTypes.SingleSpan
                  End If
                  sortedIndex += 1
              End Select
              Dim importedPurlinsOverlapTemp As Boolean = CType(bottomPurlinOverlapList.Item(unSortedIndex), Boolean)
              Dim currentPurlin As BayPurlin = frameBuildingBays.AlongTheBuildingBays.AddPurlinRunFromY(currentPurlins, importedPurlinsSystemTypes, currentPurlins.RemainingNumberOfBaySpans, spanType, purlinPosition, importedPurlinsPositionFrom, purlinLB_mm, importedPurlinRestrictedSelection, deepestImportedSectionDepth, importedPurlinsDeflectionLimit_Downward, importedPurlinsDeflectionLimit_Upward, importedPurlinsOverlapTemp)
            Next
          End If

          ' For hipped roofs, across-building bays are also filled from jack rafters and hip
          ' rakers, with X and Y swapped. The start Y must be within 2 mm of the bay origin Y, and
          ' both X ends must lie within the frame's length.
          If currentRoofType = BuildingDimensions.RoofTypes.Hipped Then

            For Each currentBay As Bay In frameBuildingBays.AcrossTheBuildingBays

              For Each portalJackRafter As JackRafter In _frameGeometry.JackRafterList
                With portalJackRafter
                  If Math.Abs(.StartCoordinates_mm.y - currentBay.BayOrigin_mm.Y) < 2 AndAlso .StartCoordinates_mm.x >= currentBay.BayOrigin_mm.X - 1 AndAlso .StartCoordinates_mm.x <= portalBuildingDimensionsFrame.Origin_mm.X + portalBuildingDimensionsFrame.Length_mm + 1 AndAlso .EndCoordinates_mm.x >= currentBay.BayOrigin_mm.X - 1 AndAlso .EndCoordinates_mm.x <= portalBuildingDimensionsFrame.Origin_mm.X + portalBuildingDimensionsFrame.Length_mm + 1 Then

                    'TOP IMPORT
                    'Retrieve value for the by-frame basis
                    For Each portalPurlinList As MemberPurlinList In PurlinList
                      For Each portalPurlin As Purlin In portalPurlinList.Purlins
                        ' For jack rafters the sides are reversed: a left-hand jack rafter must be
                        ' the purlin's end support, and a right-hand one its start support.
                        If (.BayPosition = BayPurlin.BayPositions.LeftHand AndAlso portalPurlin.PurlinEndSupportMember Is portalJackRafter) OrElse (.BayPosition = BayPurlin.BayPositions.RightHand AndAlso portalPurlin.PurlinStartSupportMember Is portalJackRafter) Then
                          Dim overlapping As Boolean = portalPurlin.StayMembers.Count > 0

                          Dim currentBayPurlin As New BayPurlin
                          With currentBayPurlin
                            .MemberID = portalPurlin.MemberId
                            .SystemType = importedPurlinsSystemTypes
                            If portalPurlin.SupportMembers.Count > 1 Then
                              .SpanType = BayPurlin.SpanTypes.DoubleSpan
                            Else
                              .SpanType = BayPurlin.SpanTypes.SingleSpan
                            End If
                            .InitialSpanType = .SpanType
                            .BayPosition = portalJackRafter.BayPosition
                            .DistanceFromType = importedPurlinsPositionFrom
                            .RestrictSectionSelection = importedPurlinRestrictedSelection
                            .DeflectionLimit_Downward = importedPurlinsDeflectionLimit_Downward
                            .DeflectionLimit_Upward = importedPurlinsDeflectionLimit_Upward
                            .RafterStay = overlapping
                          End With
                          currentBay.BayPurlins.Add(currentBayPurlin)

                          With currentBayPurlin
                            Dim currentPurlin As New Drawing.Line3DR(portalJackRafter.StartCoordinates_mm.ToPoint3DR, portalJackRafter.EndCoordinates_mm.ToPoint3DR)
                            ' The slope is taken in the XZ plane, the offsets are applied to X,
                            ' and the position is set through PositionFromX.
                            Dim currentSlope As Double = currentPurlin.AbsXZSlope_radiansR
                            Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, portalPurlin.SheetingDimension_mm)
                            Dim currentSheetLength As Double
                            If portalJackRafter.BayPosition = BayPurlin.BayPositions.LeftHand Then
                              currentSheetLength = portalPurlin.StartCoordinates_mm.x + offset
                            Else
                              currentSheetLength = portalPurlin.StartCoordinates_mm.x - offset
                            End If
                            offset = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                            If portalJackRafter.BayPosition = BayPurlin.BayPositions.LeftHand Then
                              currentSheetLength -= offset
                            Else
                              currentSheetLength += offset
                            End If

                            'set the initial purlin distance from value!
                            .DistanceFromValid = .PositionFromX(currentSheetLength)
                            ' Placements in the across bays do not set portalPurlinsImported.
                            If .DistanceFromValid Then
                              Dim replacementString As String = sectionFactory.MultibeamSections.Mark4Reference(portalPurlin.SectionSize.SectionName, True)
                              Dim replacementSection As Sections.MultibeamSection = sectionFactory.MultibeamSections.Item(replacementString)
                              If Not replacementSection Is Nothing Then
                                .SetSectionName(replacementString)
                              End If
                              If importedPurlinOverrideSectionSelection Then
                                .RestrictToSectionDepth = deepestImportedSectionDepth
                              ElseIf replacementSection Is Nothing Then
                                .RestrictToSectionDepth = CInt(replacementString.Substring(1, 3))
                              Else
                                .RestrictToSectionDepth = replacementSection.SectionDepth_mm
                              End If
                            Else
                              'rafter is the wrong direction - remove it for the time being
                              currentBay.BayPurlins.Remove(currentBayPurlin)
                            End If
                          End With
                        End If
                      Next
                    Next
                  End If
                End With
              Next

              For Each portalHipRaker As HipRaker In _frameGeometry.HipRakerList
                With portalHipRaker
                  If Math.Abs(.StartCoordinates_mm.y - currentBay.BayOrigin_mm.Y) < 2 AndAlso .StartCoordinates_mm.x >= currentBay.BayOrigin_mm.X - 1 AndAlso .StartCoordinates_mm.x <= portalBuildingDimensionsFrame.Origin_mm.X + portalBuildingDimensionsFrame.Length_mm + 1 AndAlso .EndCoordinates_mm.x >= currentBay.BayOrigin_mm.X - 1 AndAlso .EndCoordinates_mm.x <= portalBuildingDimensionsFrame.Origin_mm.X + portalBuildingDimensionsFrame.Length_mm + 1 Then
                    'TOP IMPORT

                    'Retrieve value for the by-frame basis
                    For Each portalPurlinList As MemberPurlinList In PurlinList
                      For Each portalPurlin As Purlin In portalPurlinList.Purlins
                        ' Only purlins whose start and end X are equal are taken here, and
                        ' BayPositionAcross gives their side.
                        If portalPurlin.StartCoordinates_mm.x = portalPurlin.EndCoordinates_mm.x Then
                          If (.BayPositionAcross = BayPurlin.BayPositions.LeftHand AndAlso portalPurlin.PurlinEndSupportMember Is portalHipRaker) OrElse (.BayPositionAcross = BayPurlin.BayPositions.RightHand AndAlso portalPurlin.PurlinStartSupportMember Is portalHipRaker) Then
                            Dim overlapping As Boolean = portalPurlin.StayMembers.Count > 0

                            Dim currentBayPurlin As New BayPurlin
                            With currentBayPurlin
                              .MemberID = portalPurlin.MemberId
                              .SystemType = importedPurlinsSystemTypes
                              If portalPurlin.SupportMembers.Count > 1 Then
                                .SpanType = BayPurlin.SpanTypes.DoubleSpan
                              Else
                                .SpanType = BayPurlin.SpanTypes.SingleSpan
                              End If
                              .InitialSpanType = .SpanType
                              .BayPosition = portalHipRaker.BayPositionAcross
                              .DistanceFromType = importedPurlinsPositionFrom
                              .RestrictSectionSelection = importedPurlinRestrictedSelection
                              .DeflectionLimit_Downward = importedPurlinsDeflectionLimit_Downward
                              .DeflectionLimit_Upward = importedPurlinsDeflectionLimit_Upward
                              .RafterStay = overlapping
                            End With
                            currentBay.BayPurlins.Add(currentBayPurlin)

                            With currentBayPurlin
                              Dim currentPurlin As New Drawing.Line3DR(portalHipRaker.StartCoordinates_mm.ToPoint3DR, portalHipRaker.EndCoordinates_mm.ToPoint3DR)
                              Dim currentSlope As Double = currentPurlin.AbsXZSlope_radiansR
                              Dim offset As Double = SheetingDimensionOffsetLength_mm(currentSlope, portalPurlin.SheetingDimension_mm)
                              Dim currentSheetLength As Double
                              If portalHipRaker.BayPositionAcross = BayPurlin.BayPositions.LeftHand Then
                                currentSheetLength = portalPurlin.StartCoordinates_mm.x + offset
                              Else
                                currentSheetLength = portalPurlin.StartCoordinates_mm.x - offset
                              End If
                              offset = SheetingDimensionOffsetLength_mm(currentSlope, roofSheetingDimension)
                              If portalHipRaker.BayPositionAcross = BayPurlin.BayPositions.LeftHand Then
                                currentSheetLength -= offset
                              Else
                                currentSheetLength += offset
                              End If

                              'set the initial purlin distance from value!
                              .DistanceFromValid = .PositionFromX(currentSheetLength)
                              If .DistanceFromValid Then
                                Dim replacementString As String = sectionFactory.MultibeamSections.Mark4Reference(portalPurlin.SectionSize.SectionName, True)
                                Dim replacementSection As Sections.MultibeamSection = sectionFactory.MultibeamSections.Item(replacementString)
                                If Not replacementSection Is Nothing Then
                                  .SetSectionName(replacementString)
                                End If
                                If importedPurlinOverrideSectionSelection Then
                                  .RestrictToSectionDepth = deepestImportedSectionDepth
                                ElseIf replacementSection Is Nothing Then
                                  .RestrictToSectionDepth = CInt(replacementString.Substring(1, 3))
                                Else
                                  .RestrictToSectionDepth = replacementSection.SectionDepth_mm
                                End If
                              Else
                                'rafter is the wrong direction - remove it for the time being
                                currentBay.BayPurlins.Remove(currentBayPurlin)
                              End If
                            End With
                          End If
                        End If
                      Next
                    Next
                  End If
                End With
              Next
            Next

          End If
        Next

        'Link each BayPurlin to the bay and purlin where its run starts
        For Each importedBuildingDimensionsFrame As BuildingDimensionsFrame In destinationObject.BuildingDimensions.BuildingDimensionsFrames
          With importedBuildingDimensionsFrame.BuildingBays
            For Each importedBay As Bay In .AlongTheBuildingBays
              For Each importedBayPurlin As BayPurlin In importedBay.BayPurlins
                ' Each BayPurlin is compared with every purlin of every bay in the same list,
                ' itself included. Two match when their start Y values differ by less than 0.2 mm.
                ' StartBayIndex, span type and id come from the first match in bay order, while
                ' startBayIndex tracks the lowest matching index.
                importedBayPurlin.StartBayIndex = -1
                Dim startBayIndex As Integer = importedBay.Index
                Dim baySpan As Integer = 1
                Dim purlinY As Double = importedBayPurlin.StartCoordinates_mm.Y
                For Each otherBay As Bay In .AlongTheBuildingBays
                  For Each otherBayPurlin As BayPurlin In otherBay.BayPurlins
                    If Math.Abs(otherBayPurlin.StartCoordinates_mm.Y - purlinY) < 0.2 Then
                      If otherBay.Index < startBayIndex Then startBayIndex = otherBay.Index
                      With importedBayPurlin
                        If .StartBayIndex = -1 Then
                          .StartBayIndex = otherBay.Index
                          .StartBaySpanType = otherBayPurlin.SpanType
                          .StartPurlinID = otherBayPurlin.MemberID
                        End If
                      End With
                    End If
                  Next
                Next
                ' For example, with matching purlins in bays 0, 1 and 2, the one in bay 2 gets 2 −
                ' 0 + 1 = 3 spans, or 4 if it is a double span. BaySpan is always set to 1.
                importedBayPurlin.NumberOfBaySpans = importedBay.Index - startBayIndex + 1
                If importedBayPurlin.SpanType = BayPurlin.SpanTypes.DoubleSpan Then
                  importedBayPurlin.NumberOfBaySpans += 1
                End If
                importedBayPurlin.BaySpan = baySpan
              Next
            Next

            ' Across-building bays are linked the same way, also by start Y.
            For Each importedBay As Bay In .AcrossTheBuildingBays
              For Each importedBayPurlin As BayPurlin In importedBay.BayPurlins
                importedBayPurlin.StartBayIndex = -1
                Dim startBayIndex As Integer = importedBay.Index
                Dim baySpan As Integer = 1
                Dim purlinY As Double = importedBayPurlin.StartCoordinates_mm.Y
                For Each otherBay As Bay In .AcrossTheBuildingBays
                  For Each otherBayPurlin As BayPurlin In otherBay.BayPurlins
                    If Math.Abs(otherBayPurlin.StartCoordinates_mm.Y - purlinY) < 0.2 Then
                      If otherBay.Index < startBayIndex Then startBayIndex = otherBay.Index
                      With importedBayPurlin
                        If .StartBayIndex = -1 Then
                          .StartBayIndex = otherBay.Index
                          .StartBaySpanType = otherBayPurlin.SpanType
                          .StartPurlinID = otherBayPurlin.MemberID
                        End If
                      End With
                    End If
                  Next
                Next
                importedBayPurlin.NumberOfBaySpans = importedBay.Index - startBayIndex + 1
                If importedBayPurlin.SpanType = BayPurlin.SpanTypes.DoubleSpan Then
                  importedBayPurlin.NumberOfBaySpans += 1
                End If
                importedBayPurlin.BaySpan = baySpan
              Next
            Next
          End With
        Next
      Else
        ' Reached when no subscriber handled the settings event. The building dimensions, bays,
        ' loads and site data have already been written by then.
        Return "Import Cancelled"
      End If
    End If

    'DataTransfer
    destinationObject.PortalTransferPath = _transferDocument
    ' An empty string signals success to the caller.
    Return ""
  End Function

  ''' <summary>
  ''' Turns a column top into a wall height at the cladding. It takes off half the rafter depth
  ''' measured vertically (÷ cos) and tan(slope) times half the column depth and the wall offset. It
  ''' then adds the roof offset measured vertically. For example, top 6000, 6°, roof offset 150,
  ''' wall offset 300, half rafter 266.5 and half column 200 give 6000 − (267.97 + 21.02 + 31.53) +
  ''' 150.83 = 5830.31.
  ''' </summary>
  Private Function WallHeightFromColumnTop_mm(ByVal columnTop_mm As Double, ByVal rafterSlope_degrees As Double, ByVal offsetFromRoof_mm As Double, ByVal offsetFromFace_mm As Double, ByVal halfRafterSectionDepth_mm As Double, ByVal halfColumnSectionDepth_mm As Double) As Double
    Dim roofOffset_rads As Double = rafterSlope_degrees * (Math.PI / 180)
    Dim wallHeight_mm As Double = halfRafterSectionDepth_mm / Math.Cos(roofOffset_rads)
    wallHeight_mm += Math.Tan(roofOffset_rads) * halfColumnSectionDepth_mm
    Dim roofHeightFromCladFace_mm As Double = offsetFromRoof_mm / Math.Cos(roofOffset_rads)
    Dim wallHeightFromCladFace_mm As Double = Math.Tan(roofOffset_rads) * offsetFromFace_mm
    Return columnTop_mm - (wallHeight_mm + wallHeightFromCladFace_mm) + roofHeightFromCladFace_mm
  End Function

  ''' <summary>
  ''' Raises the rafter top by the roof offset measured vertically (offset ÷ cos slope). Only
  ''' monopitch roofs also add tan(slope) × the wall offset, and a slope of exactly 0 adds the
  ''' offset as it is. For example, top 8000, 6° and roof offset 400 give 8402.20; as a monopitch
  ''' with a wall offset of 300, the result is 8433.73.
  ''' </summary>
  Private Function ApexHeightFromRafterSlopeTop_mm(ByVal rafterSlopeTop_mm As Double, ByVal currentRoofType As BuildingDimensions.RoofTypes, ByVal rafterSlope_degrees As Double, ByVal offsetFromRoof_mm As Double, ByVal offsetFromFace_mm As Double) As Double
    Dim currentApexHeight As Double = 0
    If rafterSlope_degrees = 0 Then
      currentApexHeight = offsetFromRoof_mm
    Else
      Dim roofOffset_rads As Double = rafterSlope_degrees * (Math.PI / 180)
      currentApexHeight += offsetFromRoof_mm / Math.Cos(roofOffset_rads)
      Select Case currentRoofType
        Case BuildingDimensions.RoofTypes.MonoPitched
          currentApexHeight += Math.Tan(roofOffset_rads) * offsetFromFace_mm
      End Select
    End If
    Return rafterSlopeTop_mm + currentApexHeight
  End Function

  ''' <summary>
  ''' Copies the purlins of the project's bays into the purlin list.
  ''' </summary>
  ''' <param name="sourceObject">Project to copy the purlins from.</param>
  ''' <param name="programName">Name of the program recorded in the change control.</param>
  Public Sub CopyFromProject(ByVal sourceObject As Project, ByVal programName As String)
    ' Reverses the purlin import. For each bay it finds the left- and right-hand supports, clears
    ' their existing purlins, and writes each BayPurlin back as a Purlin with its supports, stay
    ' members and optional sleeve.
    Dim lastSupportIndex As Integer
    Dim lhsSupportMemberId As String
    Dim lhsPurlinList As MemberPurlinList
    Dim rhsSupportMemberId As String
    Dim rhsPurlinList As MemberPurlinList
    ' Holds the last support found in the support loop, so for each purlin it ends as the support
    ' at lastSupportIndex.
    Dim endSupportMember As Object
    Dim endSupportMemberId As String

    ' Stamps the purlin section with the calling program's name and the current local time.
    With _purlinList.ChangeControl
      .ProgramName = programName
      .TimeStamp = Now
    End With
    Dim roofSheetingDimension As Single = sourceObject.BuildingDimensions.RoofSheetingDimension_mm
    Dim halfRoofSectionDepth As Double = Sections.Sections.SharedInstance.UniversalSection(sourceObject.BuildingDimensions.RoofRafterSectionName).SectionDepth_mm / 2
    ' Reverses the import subtraction by adding half the roof rafter depth back. For example,
    ' 113.5 + 266.5 gives 380.
    Dim purlinSheetingDimension As Double = roofSheetingDimension + halfRoofSectionDepth
    For Each sourceFrame As BuildingDimensionsFrame In sourceObject.BuildingDimensions.BuildingDimensionsFrames
      With sourceFrame.BuildingBays
        ' Index of the last bay. A support index past it refers to the far end of the frame.
        Dim lastBayIndex As Integer = .AlongTheBuildingBays.Count - 1
        For Each sourceBay As Bay In .AlongTheBuildingBays
          Dim bayIndex As Integer = sourceBay.Index

          ' A bay's supports are looked up at the bay origin, first as a rafter and then as a hip
          ' raker, once for each side. A side whose support is not found keeps no id or purlin
          ' list from the bay before.
          lhsSupportMemberId = Nothing
          lhsPurlinList = Nothing
          Dim lhsSupportMember As Object = _frameGeometry.RafterList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, sourceBay.BayOrigin_mm, BayPurlin.BayPositions.LeftHand)
          If lhsSupportMember Is Nothing Then
            lhsSupportMember = _frameGeometry.HipRakerList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, sourceBay.BayOrigin_mm, BayPurlin.BayPositions.LeftHand, True)
            If Not lhsSupportMember Is Nothing Then
              lhsSupportMemberId = CType(lhsSupportMember, HipRaker).MemberId
            End If
          Else
            lhsSupportMemberId = CType(lhsSupportMember, Rafter).MemberId
          End If
          If Not lhsSupportMember Is Nothing Then
            lhsPurlinList = _purlinList.Item(lhsSupportMemberId)
            If Not lhsPurlinList Is Nothing Then
              ' A found support's purlins are removed before any new ones are added, so each call
              ' rebuilds that list from the project.
              lhsPurlinList.Purlins.Clear()
            End If
          End If

          rhsSupportMemberId = Nothing
          rhsPurlinList = Nothing
          Dim rhsSupportMember As Object = _frameGeometry.RafterList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, sourceBay.BayOrigin_mm, BayPurlin.BayPositions.RightHand)
          If rhsSupportMember Is Nothing Then
            rhsSupportMember = _frameGeometry.HipRakerList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, sourceBay.BayOrigin_mm, BayPurlin.BayPositions.RightHand, True)
            If Not rhsSupportMember Is Nothing Then
              rhsSupportMemberId = CType(rhsSupportMember, HipRaker).MemberId
            End If
          Else
            rhsSupportMemberId = CType(rhsSupportMember, Rafter).MemberId
          End If
          If Not rhsSupportMember Is Nothing Then
            rhsPurlinList = _purlinList.Item(rhsSupportMemberId)
            If Not rhsPurlinList Is Nothing Then
              rhsPurlinList.Purlins.Clear()
            End If
          End If

          For Each sourceBayPurlin As BayPurlin In sourceBay.BayPurlins
            Dim targetPurlinList As MemberPurlinList
            Dim startSupportMember As Object
            Dim startSupportMemberId As String
            If sourceBayPurlin.BayPosition = BayPurlin.BayPositions.LeftHand Then
              targetPurlinList = lhsPurlinList
              startSupportMember = lhsSupportMember
              startSupportMemberId = lhsSupportMemberId
            Else
              targetPurlinList = rhsPurlinList
              startSupportMember = rhsSupportMember
              startSupportMemberId = rhsSupportMemberId
            End If
            ' A side with no list yet gets a new one, registered in _purlinList. It is kept for
            ' the rest of this bay, so later purlins on that side share it.
            If targetPurlinList Is Nothing Then
              targetPurlinList = New MemberPurlinList
              With targetPurlinList
                .Parent = _purlinList
                .ParentMemberId = startSupportMemberId
              End With
              _purlinList.Add(targetPurlinList)
              If sourceBayPurlin.BayPosition = BayPurlin.BayPositions.LeftHand Then
                lhsPurlinList = targetPurlinList
              Else
                rhsPurlinList = targetPurlinList
              End If
            End If

            ' A double span reaches two bays on, and a single span one bay on. For example, with 5
            ' bays (0 to 4), a double span in bay 3 covers supports 3 to 5, and 5 lies past the
            ' last bay.
            Select Case sourceBayPurlin.SpanType
              Case BayPurlin.SpanTypes.DoubleSpan
                lastSupportIndex = bayIndex + 2
              Case BayPurlin.SpanTypes.SingleSpan
                lastSupportIndex = bayIndex + 1
            End Select

            Dim newPurlin As New Purlin
            With newPurlin
              .Parent = targetPurlinList.Purlins
              ' Ids come from the purlin section's NextUniqueID.
              .MemberId = _purlinList.NextUniqueID
              .SheetingDimension_mm = purlinSheetingDimension
              ' The selected section name is converted with Mark3Reference, and the manufacturer
              ' and range are fixed strings.
              .SectionSize.SectionName = Sections.Sections.SharedInstance.MultibeamSections.Mark3Reference(sourceBayPurlin.SelectedSectionName)
              .SectionSize.Manufacturer = "Ward"
              .SectionSize.RangeName = "MultiBeam"
              For supportIndex As Integer = bayIndex To lastSupportIndex
                endSupportMemberId = Nothing
                ' Past the last bay, the support is looked up at the frame's end point: origin X
                ' plus length.
                If supportIndex > lastBayIndex Then
                  Dim endOfFrame As New Drawing.Point3DF(sourceFrame.Origin_mm.X + sourceFrame.Length_mm, sourceFrame.Origin_mm.Y, sourceFrame.Origin_mm.Z)
                  endSupportMember = _frameGeometry.RafterList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, endOfFrame, sourceBayPurlin.BayPosition)
                  If endSupportMember Is Nothing Then
                    endSupportMember = _frameGeometry.HipRakerList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, endOfFrame, sourceBayPurlin.BayPosition, True)
                    If Not endSupportMember Is Nothing Then
                      endSupportMemberId = CType(endSupportMember, HipRaker).MemberId
                    End If
                  Else
                    endSupportMemberId = CType(endSupportMember, Rafter).MemberId
                  End If
                Else
                  Dim supportBay As Bay = sourceFrame.BuildingBays.AlongTheBuildingBays.Item(supportIndex)
                  endSupportMember = _frameGeometry.RafterList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, supportBay.BayOrigin_mm, sourceBayPurlin.BayPosition)
                  If endSupportMember Is Nothing Then
                    endSupportMember = _frameGeometry.HipRakerList.Item(sourceFrame.Origin_mm, sourceFrame.Width_mm, supportBay.BayOrigin_mm, sourceBayPurlin.BayPosition, True)
                    If Not endSupportMember Is Nothing Then
                      endSupportMemberId = CType(endSupportMember, HipRaker).MemberId
                    End If
                  Else
                    endSupportMemberId = CType(endSupportMember, Rafter).MemberId
                  End If
                End If
                ' The starting bay's support is not listed as a support member, but the later ones
                ' are. When the bay purlin has a rafter stay, a stay member is added at every
                ' index, the start included. In the example above, the supports are 4 and 5 and
                ' the stays are 3, 4 and 5.
                If supportIndex > bayIndex Then
                  Dim newSupportMember As New SupportMember
                  newSupportMember.Parent = .SupportMembers
                  newSupportMember.MemberId = endSupportMemberId
                  .SupportMembers.Add(newSupportMember)
                End If
                If sourceBayPurlin.RafterStay Then
                  Dim newStayMember As New StayMember
                  newStayMember.MemberId = endSupportMemberId
                  .StayMembers.Add(newStayMember)
                End If
              Next
              ' Start and end supports are swapped for right-hand purlins, matching the sides used
              ' on import.
              If sourceBayPurlin.BayPosition = BayPurlin.BayPositions.LeftHand Then
                .SetStartAndEndSupportMembers(startSupportMember, endSupportMember)
              Else
                .SetStartAndEndSupportMembers(endSupportMember, startSupportMember)
              End If
              ' The position along the support comes from the bay purlin's start Y.
              .PositionFromY(sourceBayPurlin.StartCoordinates_mm.Y)
            End With
            targetPurlinList.Purlins.Add(newPurlin)

            ' A purlin sleeved to the previous one gets a 1000 mm sleeve centred on its start. The
            ' sleeve takes the selected section's sleeve reference when the table holds that
            ' section.
            If sourceBayPurlin.SleevedToPreviousBayPurlin Then
              Dim newSleeve As New Sleeve
              With newSleeve
                .DistanceAlongMember_mm = newPurlin.DistanceAlongMember_mm
                .Length_mm = 1000
                .CentreCoordinates_mm = newPurlin.StartCoordinates_mm
                Dim sleeveSection As Sections.MultibeamSection = Sections.Sections.SharedInstance.MultibeamSections.Item(sourceBayPurlin.SelectedSectionName)
                If Not sleeveSection Is Nothing Then
                  .SectionSize.SectionName = sleeveSection.SleeveReference
                End If
                .SectionSize.Manufacturer = "Ward"
                .SectionSize.RangeName = "MultiBeam"
              End With
              targetPurlinList.Sleeves.Add(newSleeve)
            End If
          Next
        Next
      End With
    Next
  End Sub

  ''' <summary>
  ''' Raised once per CopyToProject call that has purlins or restraints, before any purlin is
  ''' placed. Handlers may alter the proposed settings in e and must set Handled for the import to
  ''' continue.
  ''' </summary>
  Public Event RequestingImportedPurlinSettings(ByVal sender As Object, ByVal e As RequestingImportedPurlinSettingsEventArgs)
  Protected Sub OnRequestingImportedPurlinSettings(ByVal e As RequestingImportedPurlinSettingsEventArgs)
    RaiseEvent RequestingImportedPurlinSettings(Me, e)
  End Sub
#End Region

#Region "Section Names and Sizes"
  ''' <summary>
  ''' Returns the section of the highest rafter, the one with the largest maximum Z, on any grid
  ''' line. On a tie the first one found is kept. Nothing is returned when no grid-line rafter rises
  ''' above 0.
  ''' </summary>
  Public Function RoofRafterSectionName() As String
    Dim currentMaximumZCoordinate_mm As Double = 0
    Dim currentRoofSectionName As String
    For Each portalGridLine As GridLine In _frameGeometry.GridLineList
      Dim portalRafterList As New ArrayList
      For Each portalRafter As Rafter In _frameGeometry.RafterList
        If portalRafter.StartCoordinates_mm.x = portalGridLine.DistanceAlongBuilding_mm Then portalRafterList.Add(portalRafter)
      Next
      portalRafterList.Sort()
      For Each portalRafter As Rafter In portalRafterList
        With portalRafter
          If .MaximumZCoordinate_mm > currentMaximumZCoordinate_mm Then
            currentMaximumZCoordinate_mm = .MaximumZCoordinate_mm
            currentRoofSectionName = .SectionName
          End If
        End With
      Next
    Next
    Return currentRoofSectionName
  End Function

  ''' <summary>
  ''' Largest sheeting dimension across all purlins. Double.MinValue means there are none, and
  ''' callers test for it.
  ''' </summary>
  Public Function PurlinMaximumSheetingDimension_mm() As Double
    Dim currentMaximumSheetingDimension_mm As Double = Double.MinValue
    For Each portalPurlinList As MemberPurlinList In _purlinList
      For Each portalPurlin As Purlin In portalPurlinList.Purlins
        currentMaximumSheetingDimension_mm = Math.Max(currentMaximumSheetingDimension_mm, portalPurlin.SheetingDimension_mm)
      Next
    Next
    Return currentMaximumSheetingDimension_mm
  End Function

  ''' <summary>
  ''' Same maximum, limited to the purlins listed under one support member id. Double.MinValue when
  ''' that member has no list or an empty one.
  ''' </summary>
  Public Function PurlinMaximumSheetingDimension_mm(ByVal supportMemberId As String) As Double
    Dim portalPurlinList As MemberPurlinList
    Dim currentMaximumSheetingDimension_mm As Double = Double.MinValue
    portalPurlinList = PurlinList.Item(supportMemberId)
    If Not portalPurlinList Is Nothing Then
      For Each portalPurlin As Purlin In portalPurlinList.Purlins
        currentMaximumSheetingDimension_mm = Math.Max(currentMaximumSheetingDimension_mm, portalPurlin.SheetingDimension_mm)
      Next
    End If
    Return currentMaximumSheetingDimension_mm
  End Function

  ''' <summary>
  ''' Largest sheeting dimension across all rails, with Double.MinValue when there are none.
  ''' </summary>
  Public Function RailMaximumSheetingDimension_mm() As Double
    Dim currentMaximumSheetingDimension_mm As Double = Double.MinValue
    For Each portalRailList As MemberRailList In _railList
      For Each portalRail As Rail In portalRailList.Rails
        currentMaximumSheetingDimension_mm = Math.Max(currentMaximumSheetingDimension_mm, portalRail.SheetingDimension_mm)
      Next
    Next
    Return currentMaximumSheetingDimension_mm
  End Function

  ''' <summary>
  ''' Same maximum for the rails on one support member. Double.MinValue when the member has no list
  ''' or an empty one.
  ''' </summary>
  Public Function RailMaximumSheetingDimension_mm(ByVal supportMemberId As String) As Double
    Dim portalRailList As MemberRailList
    Dim currentMaximumSheetingDimension_mm As Double = Double.MinValue
    portalRailList = RailList.Item(supportMemberId)
    If Not portalRailList Is Nothing Then
      For Each portalRail As Rail In portalRailList.Rails
        currentMaximumSheetingDimension_mm = Math.Max(currentMaximumSheetingDimension_mm, portalRail.SheetingDimension_mm)
      Next
    End If
    Return currentMaximumSheetingDimension_mm
  End Function

  ''' <summary>
  ''' Largest cladding dimension over the restraint lists whose parent member is a rafter; other
  ''' lists are ignored. Double.MinValue when none qualify.
  ''' </summary>
  Public Function MaximumCladdingDimension_mm() As Double
    Dim currentMaximumCladdingDimension_mm As Double = Double.MinValue
    For Each portalRestraintList As MemberRestraintList In _restraintList
      With portalRestraintList
        If Not _frameGeometry.RafterList.Item(.ParentMemberId) Is Nothing Then currentMaximumCladdingDimension_mm = Math.Max(currentMaximumCladdingDimension_mm, CDbl(portalRestraintList.CladdingDimension))
      End With
    Next
    Return currentMaximumCladdingDimension_mm
  End Function

  ''' <summary>
  ''' Cladding dimension of the member's single restraint list, converted with CDbl. Double.MinValue
  ''' when the member has no list.
  ''' </summary>
  Public Function MaximumCladdingDimension_mm(ByVal supportMemberId As String) As Double
    Dim portalRestraintList As MemberRestraintList
    Dim currentMaximumCladdingDimension_mm As Double = Double.MinValue
    portalRestraintList = RestraintList.Item(supportMemberId)
    If Not portalRestraintList Is Nothing Then currentMaximumCladdingDimension_mm = CDbl(portalRestraintList.CladdingDimension)
    Return currentMaximumCladdingDimension_mm
  End Function

  ''' <summary>
  ''' Largest purlin sheeting dimension less half the roof rafter depth; the local holds the full
  ''' depth and is halved in the return. Returns Single.MinValue when there are no purlins. For
  ''' example, 380 with a depth of 533 gives 113.5.
  ''' </summary>
  Public Function RoofSheetingDimension_mm() As Single
    Dim halfRoofSectionDepth As Single = Sections.Sections.SharedInstance.UniversalSection(RoofRafterSectionName).SectionDepth_mm
    Dim purlinMaximumSheetingDimension As Double = PurlinMaximumSheetingDimension_mm()
    If purlinMaximumSheetingDimension = Double.MinValue Then Return Single.MinValue
    Return purlinMaximumSheetingDimension - halfRoofSectionDepth / 2
  End Function

  ''' <summary>
  ''' Computes sin(slope) × dimension, used to shift plan positions between sheeting dimensions. For
  ''' example, 0.1047 rad (6°) and 380 give 39.72.
  ''' </summary>
  Public Function SheetingDimensionOffsetLength_mm(ByVal supportSlope_radians As Double, ByVal sheetingDimension_mm As Double) As Double
    Return Math.Sin(supportSlope_radians) * sheetingDimension_mm
  End Function

  ''' <summary>
  ''' Computes cos(slope) × dimension. For example, 6° and 380 give 377.92.
  ''' </summary>
  Public Function SheetingDimensionOffsetHeight_mm(ByVal supportSlope_radians As Double, ByVal sheetingDimension_mm As Double) As Double
    Return Math.Cos(supportSlope_radians) * sheetingDimension_mm
  End Function

  ''' <summary>
  ''' Later of two dates, with Nothing (Date.MinValue) treated as absent. The result is rebuilt from
  ''' ticks, so its Kind is Unspecified. With one value Nothing, the other is returned as it is.
  ''' </summary>
  Private Function DateMax(ByVal val1 As Date, ByVal val2 As Date) As Date
    If val1 = Nothing Then Return val2
    If val2 = Nothing Then Return val1
    Return New Date(Math.Max(val1.Ticks, val2.Ticks))
  End Function

  ''' <summary>
  ''' Earlier of two dates, with the same handling of Nothing. It is Shared, so it can be called
  ''' without an instance.
  ''' </summary>
  Public Shared Function DateMin(ByVal val1 As Date, ByVal val2 As Date) As Date
    If val1 = Nothing Then Return val2
    If val2 = Nothing Then Return val1
    Return New Date(Math.Min(val1.Ticks, val2.Ticks))
  End Function
#End Region

#Region "Clone, CopyFrom, CopyTo"
  ''' <summary>
  ''' Copies the PortalTransfer to another object.
  ''' </summary>
  ''' <param name="destinationObject">Destination object to copy data into.</param>
  Public Sub CopyTo(ByVal destinationObject As PortalTransfer)
    ' Pairs the properties by position in the two descriptor collections. A value is copied only
    ' when the names at the same index agree.
    Dim originalProperties As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me)
    Dim destinationProperties As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(destinationObject)
    For i As Integer = 0 To originalProperties.Count - 1
      If destinationProperties(i).Name = originalProperties(i).Name Then destinationProperties(i).SetValue(destinationObject, originalProperties(i).GetValue(Me))
    Next
  End Sub
#End Region

End Class
