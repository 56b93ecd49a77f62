' Holds a project's job number, title, structure description and engineer as plain strings. It
' reads and writes them as a References XML element with one child per value.
' ProjectReferencesUIAdaptor shows the four values read-only for display, in the order set by
' ProjectReferencesUISort.
Imports System
Imports System.ComponentModel
Imports System.Xml

<TypeConverter(GetType(ProjectReferencesUISort))> _
Public Class ProjectReferencesUIAdaptor
  Inherits DisplayNameObject

  Private _projectReferences As ProjectReferences

  Public Sub New(ByVal projectReferences As ProjectReferences)
    _projectReferences = projectReferences
  End Sub

  <DisplayName("Job Number")> _
  Public ReadOnly Property JobNumber() As String
    Get
      Return _projectReferences.JobNumber
    End Get
  End Property
  <DisplayName("Title")> _
  Public ReadOnly Property Title() As String
    Get
      Return _projectReferences.Title
    End Get
  End Property
  <DisplayName("Structure")> _
  Public ReadOnly Property StructureDetails() As String
    Get
      Return _projectReferences.StructureDetails
    End Get
  End Property
  <DisplayName("Engineer")> _
  Public ReadOnly Property Engineer() As String
    Get
      Return _projectReferences.Engineer
    End Get
  End Property
End Class
Class ProjectReferencesUISort
  Inherits BaseSorter
  Public Sub New()
    ' These strings repeat the adaptor's property names, so renaming a property needs the same
    ' change here.
    SortOrder = New String() {"JobNumber", "Title", "StructureDetails", "Engineer"}
  End Sub
End Class

Public Class ProjectReferences
  Private _jobNumber As String
  Private _title As String
  Private _structureDetails As String
  Private _engineer As String

  Public Property JobNumber() As String
    Get
      Return _jobNumber
    End Get
    Set(ByVal Value As String)
      _jobNumber = Value
    End Set
  End Property
  Public Property Title() As String
    Get
      Return _title
    End Get
    Set(ByVal Value As String)
      _title = Value
    End Set
  End Property
  Public Property StructureDetails() As String
    Get
      Return _structureDetails
    End Get
    Set(ByVal Value As String)
      _structureDetails = Value
    End Set
  End Property
  Public Property Engineer() As String
    Get
      Return _engineer
    End Get
    Set(ByVal Value As String)
      _engineer = Value
    End Set
  End Property


  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceNodes As XmlNodeList)
    ' Children are matched by exact name and unknown ones are skipped. A missing child leaves its
    ' field as it was, which is Nothing on a new object.
    For Each xmlNode As XmlNode In sourceNodes
      With xmlNode
        Select Case .Name
          Case "JobNumber" : _jobNumber = .InnerText
          Case "Title" : _title = .InnerText
          ' The XML element is named Structure while the property is StructureDetails. Export
          ' writes the same element name, so both must change together.
          Case "Structure" : _structureDetails = .InnerText
          Case "Engineer" : _engineer = .InnerText
        End Select
      End With
    Next
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      ' The four children are written in a fixed order, but Import matches them by name, so their
      ' order does not matter when reading.
      .WriteStartElement("References")
      .WriteElementString("JobNumber", _jobNumber)
      .WriteElementString("Title", _title)
      .WriteElementString("Structure", _structureDetails)
      .WriteElementString("Engineer", _engineer)
      .WriteEndElement() 'End References
    End With
  End Sub
End Class
