' Holds a list of building gap widths in millimetres and reads and writes them as one
' space-separated XML element. BuildingGaps keeps BuildingGap items: Import turns the text into
' one item per token, and Export joins the items back into text. BuildingGapUIAdaptor shows one
' item read-only for display, in the property order given by BuildingGapUISort.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections

<TypeConverter(GetType(BuildingGapUISort))> _
Public Class BuildingGapUIAdaptor
  Inherits DisplayNameObject

  Private _buildingGap As BuildingGap

  Public Sub New(ByVal buildingGap As BuildingGap)
    _buildingGap = buildingGap
  End Sub

  <DisplayName("Building Gap (mm)")> _
  Public ReadOnly Property BuildingGap_mm() As Integer
    Get
      Return _buildingGap.BuildingGap_mm
    End Get
  End Property
End Class
Class BuildingGapUISort
  Inherits BaseSorter
  Public Sub New()
    ' The string repeats the adaptor's property name, so renaming that property needs the same
    ' change here.
    SortOrder = New String() {"BuildingGap_mm"}
  End Sub
End Class


Public Class BuildingGaps
  Inherits CollectionBase
  Default Public ReadOnly Property Item(ByVal index As Integer) As BuildingGap
    Get
      Return List.Item(index)
    End Get
  End Property

  Public Function Add(ByVal value As BuildingGap) As Integer
    Return List.Add(value)
  End Function

  ''' <summary>
  ''' Call to import XmlNodes into this instance.
  ''' </summary>
  ''' <param name="innerText">Xml from which to import.</param>
  Friend Sub Import(ByVal innerText As String)
    ' Each token becomes an Integer by implicit conversion, so "150.0" as written by Export reads
    ' back as 150. An empty token, as from doubled spaces or empty text, fails to convert. Items
    ' are appended to any already held.
    For Each cell As String In Split(innerText.Trim, " ")
      Dim buildingGap As New BuildingGap
      buildingGap.BuildingGap_mm = cell
      Me.Add(buildingGap)
    Next
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    If Me.Count > 0 Then
      Dim xmlAttribute As String = ""
      For Each buildingGap As BuildingGap In Me
        ' With gaps of 150 and 200 this builds "150.0 200.0 ", and TrimEnd removes the final
        ' space; an empty list writes no element at all.
        xmlAttribute &= buildingGap.BuildingGap_mm.ToString("0.0") & " "
      Next
      xmlTextWriter.WriteElementString("BuildingGaps", xmlAttribute.TrimEnd)
    End If
  End Sub
End Class

Public Class BuildingGap
  Private _buildingGap_mm As Integer

  Public Property BuildingGap_mm() As Integer
    Get
      Return _buildingGap_mm
    End Get
    Set(ByVal Value As Integer)
      _buildingGap_mm = Value
    End Set
  End Property

End Class
