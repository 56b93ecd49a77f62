' Holds the dead, service and imposed area loads of a building in kN/m² and reads and writes them
' as a Loads XML element with Dead, Service and Imposed children. BuildingLoadsUIAdaptor shows the
' three values read-only for display, in the order set by BuildingLoadsUISort.
Imports System
Imports System.Xml
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections

<TypeConverter(GetType(BuildingLoadsUISort))> _
Public Class BuildingLoadsUIAdaptor
  Inherits DisplayNameObject

  Private _buildingLoads As BuildingLoads

  Public Sub New(ByVal buildingLoads As BuildingLoads)
    _buildingLoads = buildingLoads
  End Sub

  <DisplayName("Dead Load (kN/m²)")> _
  Public ReadOnly Property DeadLoad_kNm2() As Double
    Get
      Return _buildingLoads.DeadLoad_kNm2
    End Get
  End Property
  <DisplayName("Service Load (kN/m²)")> _
  Public ReadOnly Property ServiceLoad_kNm2() As Double
    Get
      Return _buildingLoads.ServiceLoad_kNm2
    End Get
  End Property
  <DisplayName("Imposed Load (kN/m²)")> _
  Public ReadOnly Property ImposedLoad_kNm2() As Double
    Get
      Return _buildingLoads.ImposedLoad_kNm2
    End Get
  End Property
End Class
Class BuildingLoadsUISort
  Inherits BaseSorter
  Public Sub New()
    ' These strings repeat the adaptor's property names, so renaming a property needs the same
    ' change here.
    SortOrder = New String() {"DeadLoad_kNm2", "ServiceLoad_kNm2", "ImposedLoad_kNm2"}
  End Sub
End Class

Public Class BuildingLoads
  Private _deadLoad_kNm2 As Double
  Private _serviceLoad_kNm2 As Double
  Private _imposedLoad_kNm2 As Double

  Public Property DeadLoad_kNm2() As Double
    Get
      Return _deadLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _deadLoad_kNm2 = Value
    End Set
  End Property
  Public Property ServiceLoad_kNm2() As Double
    Get
      Return _serviceLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _serviceLoad_kNm2 = Value
    End Set
  End Property
  Public Property ImposedLoad_kNm2() As Double
    Get
      Return _imposedLoad_kNm2
    End Get
    Set(ByVal Value As Double)
      _imposedLoad_kNm2 = Value
    End Set
  End Property
  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceNodes As XmlNodeList)
    ' Element names are matched exactly and unknown children are skipped. A missing child leaves
    ' its field unchanged, which is zero on a new object. InnerText is converted to Double
    ' implicitly under the current culture, and non-numeric text fails.
    For Each xmlNode As XmlNode In sourceNodes
      With xmlNode
        Select Case .Name
          Case "Dead" : _deadLoad_kNm2 = .InnerText
          Case "Service" : _serviceLoad_kNm2 = .InnerText
          Case "Imposed" : _imposedLoad_kNm2 = .InnerText
        End Select
      End With
    Next
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      .WriteStartElement("Loads")
      ' Values are written in the current culture's number format, the same format Import converts
      ' with, and the child order does not matter on reading because Import matches by name.
      .WriteElementString("Dead", _deadLoad_kNm2.ToString)
      .WriteElementString("Service", _serviceLoad_kNm2.ToString)
      .WriteElementString("Imposed", _imposedLoad_kNm2.ToString)
      .WriteEndElement() 'End Loads
    End With
  End Sub
End Class
