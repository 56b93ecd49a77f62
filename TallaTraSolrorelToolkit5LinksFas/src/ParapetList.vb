' Models parapet members and stores them as repeated ParapetList XML elements. Each member has an
' id, a section name, a post orientation and start and end coordinates in millimetres.
' ParapetList.Import builds one Parapet per call from an element's attributes and its StartCoords
' and EndCoords children, handing the coordinate values to Coordinates. Export writes the members
' back in list order. Each Parapet gives the smaller and larger of its two ends on each axis, and
' ParapetList combines these into an axis-aligned bounding box over all members. ParapetUIAdaptor
' shows one member read-only, with property order from ParapetUISort.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections


<TypeConverter(GetType(ParapetUISort))> _
Public Class ParapetUIAdaptor
  Inherits DisplayNameObject

  Private _parapet As Parapet

  Public Sub New(ByVal parapet As Parapet)
    _parapet = parapet
  End Sub

  <DisplayName("Member ID")> _
  Public ReadOnly Property MemberId() As String
    Get
      Return _parapet.MemberId
    End Get
  End Property
  <DisplayName("Section Name")> _
  Public ReadOnly Property SectionName() As String
    Get
      Return _parapet.SectionName
    End Get
  End Property
  <DisplayName("Post Orientation (Degrees)")> _
  Public ReadOnly Property ColumnOrientation_Degrees() As Short
    Get
      Return _parapet.ColumnOrientation_Degrees
    End Get
  End Property
  <DisplayName("Start Coordinates (mm)")> _
  Public ReadOnly Property StartCoordinates_mm() As Coordinates
    Get
      Return _parapet.StartCoordinates_mm
    End Get
  End Property
  <DisplayName("End Coordinates (mm)")> _
  Public ReadOnly Property EndCoordinates_mm() As Coordinates
    Get
      Return _parapet.EndCoordinates_mm
    End Get
  End Property
End Class
Class ParapetUISort
  Inherits BaseSorter
  Public Sub New()
    ' These strings repeat the adaptor's property names, so renaming a property needs the same
    ' change here.
    SortOrder = New String() _
    {"MemberId", "SectionName", "ColumnOrientation_Degrees", "StartCoordinates_mm", "EndCoordinates_mm"}
  End Sub
End Class

Public Class ParapetList
  Inherits CollectionBase

  ''' <summary>
  ''' Each of these six properties folds the per-parapet extremes into one value. Minimums start
  ''' from Double.MaxValue and maximums from Double.MinValue, so an empty list returns those values
  ''' unchanged. With parapets running from x 0 to 6000 and from x 6000 to 12000, the minimum X is 0
  ''' and the maximum X is 12000.
  ''' </summary>
  Public ReadOnly Property MinimumXCoordinate_mm() As Double
    Get
      Dim result As Double = Double.MaxValue
      For Each parapet As Parapet In Me
        result = Math.Min(result, parapet.MinimumXCoordinate_mm)
      Next
      Return result
    End Get
  End Property
  Public ReadOnly Property MinimumYCoordinate_mm() As Double
    Get
      Dim result As Double = Double.MaxValue
      For Each parapet As Parapet In Me
        result = Math.Min(result, parapet.MinimumYCoordinate_mm)
      Next
      Return result
    End Get
  End Property
  Public ReadOnly Property MinimumZCoordinate_mm() As Double
    Get
      Dim result As Double = Double.MaxValue
      For Each parapet As Parapet In Me
        result = Math.Min(result, parapet.MinimumZCoordinate_mm)
      Next
      Return result
    End Get
  End Property
  Public ReadOnly Property MaximumXCoordinate_mm() As Double
    Get
      Dim result As Double = Double.MinValue
      For Each parapet As Parapet In Me
        result = Math.Max(result, parapet.MaximumXCoordinate_mm)
      Next
      Return result
    End Get
  End Property
  Public ReadOnly Property MaximumYCoordinate_mm() As Double
    Get
      Dim result As Double = Double.MinValue
      For Each parapet As Parapet In Me
        result = Math.Max(result, parapet.MaximumYCoordinate_mm)
      Next
      Return result
    End Get
  End Property
  Public ReadOnly Property MaximumZCoordinate_mm() As Double
    Get
      Dim result As Double = Double.MinValue
      For Each parapet As Parapet In Me
        result = Math.Max(result, parapet.MaximumZCoordinate_mm)
      Next
      Return result
    End Get
  End Property


  ''' <summary>
  ''' Items come from the untyped CollectionBase list and are converted to Parapet implicitly.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal index As Integer) As Parapet
    Get
      Return List.Item(index)
    End Get
  End Property

  Public Function Add(ByVal value As Parapet) As Integer
    Return List.Add(value)
  End Function

  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
    ' Each call adds exactly one parapet, so the caller runs this once per ParapetList element.
    ' The list is not cleared first.
    Dim parapet As New Parapet
    parapet.Import(sourceAttributes, sourceNodes)
    Add(parapet)
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      For Each parapet As Parapet In Me
        parapet.Export(xmlTextWriter)
      Next
    End With
  End Sub

End Class

Public Class Parapet
  Private _memberId As String
  Private _sectionName As String
  Private _columnOrientation_degrees As Short
  ''' <summary>
  ''' Both coordinate objects exist from construction because Import fills them in place rather than
  ''' assigning new ones.
  ''' </summary>
  Private _startCoordinates_mm As New Coordinates
  Private _endCoordinates_mm As New Coordinates

  Public Property MemberId() As String
    Get
      Return _memberId
    End Get
    Set(ByVal Value As String)
      _memberId = Value
    End Set
  End Property
  Public Property SectionName() As String
    Get
      Return _sectionName
    End Get
    Set(ByVal Value As String)
      _sectionName = Value
    End Set
  End Property
  Public Property ColumnOrientation_Degrees() As Short
    Get
      Return _columnOrientation_degrees
    End Get
    Set(ByVal Value As Short)
      _columnOrientation_degrees = Value
    End Set
  End Property
  Public Property StartCoordinates_mm() As Coordinates
    Get
      Return _startCoordinates_mm
    End Get
    Set(ByVal Value As Coordinates)
      _startCoordinates_mm = Value
    End Set
  End Property
  Public Property EndCoordinates_mm() As Coordinates
    Get
      Return _endCoordinates_mm
    End Get
    Set(ByVal Value As Coordinates)
      _endCoordinates_mm = Value
    End Set
  End Property

  ''' <summary>
  ''' For a parapet from (0, 0, 3000) to (6000, 0, 3000), the minimum X is 0 and the maximum X is
  ''' 6000, whichever end is listed first.
  ''' </summary>
  Public ReadOnly Property MinimumXCoordinate_mm() As Double
    Get
      Return Math.Min(_startCoordinates_mm.x, _endCoordinates_mm.x)
    End Get
  End Property
  Public ReadOnly Property MinimumYCoordinate_mm() As Double
    Get
      Return Math.Min(_startCoordinates_mm.y, _endCoordinates_mm.y)
    End Get
  End Property
  Public ReadOnly Property MinimumZCoordinate_mm() As Double
    Get
      Return Math.Min(_startCoordinates_mm.z, _endCoordinates_mm.z)
    End Get
  End Property
  Public ReadOnly Property MaximumXCoordinate_mm() As Double
    Get
      Return Math.Max(_startCoordinates_mm.x, _endCoordinates_mm.x)
    End Get
  End Property
  Public ReadOnly Property MaximumYCoordinate_mm() As Double
    Get
      Return Math.Max(_startCoordinates_mm.y, _endCoordinates_mm.y)
    End Get
  End Property
  Public ReadOnly Property MaximumZCoordinate_mm() As Double
    Get
      Return Math.Max(_startCoordinates_mm.z, _endCoordinates_mm.z)
    End Get
  End Property

  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
    ' Orientation is converted to Short implicitly, so non-numeric or out-of-range text fails.
    ' Unknown attributes are ignored.
    For Each xmlAttribute As XmlAttribute In sourceAttributes
      With xmlAttribute
        Select Case .Name
          Case "Id" : _memberId = .InnerText
          Case "SectionName" : _sectionName = .InnerText
          Case "Orientation" : _columnOrientation_degrees = .InnerText
        End Select
      End With
    Next
    For Each xmlNode As XmlNode In sourceNodes
      With xmlNode
        Select Case .Name
          ' Only the child's attributes reach Coordinates.Import. A missing child leaves that
          ' end's object as it was.
          Case "StartCoords" : _startCoordinates_mm.Import(.Attributes)
          Case "EndCoords" : _endCoordinates_mm.Import(.Attributes)
        End Select
      End With
    Next
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      .WriteStartElement("ParapetList")
      .WriteAttributeString("Id", _memberId)
      .WriteAttributeString("SectionName", _sectionName)
      .WriteAttributeString("Orientation", _columnOrientation_degrees.ToString)
      ' Coordinates.Export runs while StartCoords is the open element, so its output lands inside
      ' that element. The explicit end calls then close StartCoords and EndCoords before the outer
      ' ParapetList element is closed.
      .WriteStartElement("StartCoords")
      _startCoordinates_mm.Export(xmlTextWriter)
      .WriteEndElement() 'End StartCoords
      .WriteStartElement("EndCoords")
      _endCoordinates_mm.Export(xmlTextWriter)
      .WriteEndElement() 'End EndCoords

      .WriteEndElement() 'End ParapetList
    End With
  End Sub
End Class
