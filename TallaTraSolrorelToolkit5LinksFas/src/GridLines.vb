' Models the building's grid lines and stores them as repeated GridLineList XML elements. Each
' line has a grid reference, a frame reference and a position along the building in millimetres.
' GridLineList.Import builds one GridLine per call from an element's attributes and children, and
' Export writes every line back in list order through GridLine.Export. The list also reports the
' smallest and largest position along the building. GridLineUIAdaptor shows one line read-only for
' display, with property order from GridLineUISort.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections

<TypeConverter(GetType(GridLineUISort))> _
Public Class GridLineUIAdaptor
  Inherits DisplayNameObject

  Private _gridLine As GridLine

  Public Sub New(ByVal gridLine As GridLine)
    _gridLine = gridLine
  End Sub

  <DisplayName("Grid Reference")> _
  Public ReadOnly Property GridReference() As String
    Get
      Return _gridLine.GridReference
    End Get
  End Property
  <DisplayName("Frame Reference")> _
  Public ReadOnly Property FrameReference() As String
    Get
      Return _gridLine.FrameReference
    End Get
  End Property
  <DisplayName("Distance Along Building (mm)")> _
  Public ReadOnly Property DistanceAlongBuilding_mm() As Integer
    Get
      Return _gridLine.DistanceAlongBuilding_mm
    End Get
  End Property
End Class
Class GridLineUISort
  Inherits BaseSorter
  Public Sub New()
    ' These strings repeat the adaptor's property names, so renaming a property needs the same
    ' change here.
    SortOrder = New String() {"GridReference", "FrameReference", "DistanceAlongBuilding_mm"}
  End Sub
End Class


Public Class GridLineList
  Inherits CollectionBase
  ''' <summary>
  ''' Starts from Double.MaxValue, so an empty list returns that value rather than a real position.
  ''' With lines at 0, 6000 and 12000 the result is 0.
  ''' </summary>
  Public ReadOnly Property MinimumDistanceAlongBuilding_mm() As Double
    Get
      Dim result As Double = Double.MaxValue
      For Each gridLine As GridLine In Me
        result = Math.Min(result, gridLine.DistanceAlongBuilding_mm)
      Next
      Return result
    End Get
  End Property
  ''' <summary>
  ''' Mirrors the minimum but starts from Double.MinValue, which an empty list returns unchanged.
  ''' The same three lines give 12000.
  ''' </summary>
  Public ReadOnly Property MaximumDistanceAlongBuilding_mm() As Double
    Get
      Dim result As Double = Double.MinValue
      For Each gridLine As GridLine In Me
        result = Math.Max(result, gridLine.DistanceAlongBuilding_mm)
      Next
      Return result
    End Get
  End Property

  Default Public ReadOnly Property Item(ByVal index As Integer) As GridLine
    Get
      Return List.Item(index)
    End Get
  End Property

  Public Function Add(ByVal value As GridLine) As Integer
    Return List.Add(value)
  End Function

  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
    ' Each call adds exactly one grid line, so the caller runs this once per GridLineList element.
    ' Nothing is cleared first.
    Dim gridLine As New GridLine
    gridLine.Import(sourceAttributes, sourceNodes)
    Add(gridLine)
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      For Each gridLine As GridLine In Me
        gridLine.Export(xmlTextWriter)
      Next
    End With
  End Sub
End Class

Public Class GridLine
  Private _gridReference As String
  Private _frameReference As String
  Private _distanceAlongBuilding_mm As Integer

  Public Property GridReference() As String
    Get
      Return _gridReference
    End Get
    Set(ByVal Value As String)
      _gridReference = Value
    End Set
  End Property
  Public Property FrameReference() As String
    Get
      Return _frameReference
    End Get
    Set(ByVal Value As String)
      _frameReference = Value
    End Set
  End Property
  Public Property DistanceAlongBuilding_mm() As Integer
    Get
      Return _distanceAlongBuilding_mm
    End Get
    Set(ByVal Value As Integer)
      _distanceAlongBuilding_mm = Value
    End Set
  End Property

  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
    ' GridRef comes from an attribute, while the other two values come from child elements,
    ' matching the layout Export writes.
    For Each xmlAttribute As XmlAttribute In sourceAttributes
      With xmlAttribute
        Select Case .Name
          Case "GridRef" : _gridReference = .InnerText
        End Select
      End With
    Next
    For Each xmlNode As XmlNode In sourceNodes
      With xmlNode
        Select Case .Name
          Case "FrameReference" : _frameReference = .InnerText
          ' The text is converted to Integer implicitly, so non-numeric text fails. A missing
          ' element leaves the position at zero on a new line.
          Case "DistAlongBuilding" : _distanceAlongBuilding_mm = .InnerText
        End Select
      End With
    Next
  End Sub

  Friend Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      ' Each grid line is written as its own GridLineList element, so the list's Export produces a
      ' sequence of these, one per line.
      .WriteStartElement("GridLineList")
      .WriteAttributeString("GridRef", _gridReference)
      .WriteElementString("FrameReference", _frameReference)
      .WriteElementString("DistAlongBuilding", _distanceAlongBuilding_mm.ToString)
      .WriteEndElement() 'End GridLineList
    End With
  End Sub
End Class
