Option Strict On
Option Explicit On

Imports System.Xml
Imports TallaTra.Configuration
Imports TallaTra.Drawing

' Represents a collection of MultibeamA / MultibeamB
Public Class MultibeamSections
Inherits CollectionBase

#Region "Class variables"

  Private _parent As Object = Nothing
  Private _minimumSpanForP3xxSections_mm As Double

#End Region

#Region "Public properties"

  ''' <summary>
  ''' Kept out of XML so the back-reference is not serialized.
  ''' </summary>
  <System.Xml.Serialization.XmlIgnore()> _
  Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal value As Object)
      _parent = value
    End Set
  End Property

#End Region


#Region "Constructors"

  Public Sub New()
    MyBase.New()

    ' Set the minimum span above which P3xx Multibeams cannot be used
    _minimumSpanForP3xxSections_mm = CDbl(ApplicationSettings.SharedInstance("MinimumSpanForP3xxSections_mm", "6100").Value)
  End Sub

  Public Sub New(ByVal parent As Object)
    ' Chained first so the minimum span is also loaded on this path.
    Me.New()

    _parent = parent
  End Sub

#End Region


#Region "Indexers"

  Default Public ReadOnly Property Item(ByVal index As Integer) As MultibeamSection
    Get
      Return DirectCast(List.Item(index), MultibeamSection)
    End Get
  End Property

  Default Public ReadOnly Property Item(ByVal sectionReference As String) As MultibeamSection
    Get
      Dim returnValue As MultibeamSection = Nothing
      For Each multibeamSection As MultibeamSection In Me
        ' This is an exact match and the first hit wins. Nothing is returned when no section
        ' matches.
        If multibeamSection.SectionReference = sectionReference Then
          returnValue = multibeamSection
          Exit For
        End If
      Next multibeamSection
      Return returnValue
    End Get
  End Property

#End Region


#Region "Import / Export"

  Public Function Add(ByVal value As MultibeamSection) As Integer
    ' Set the parent reference
    value.Parent = Me
    Return (List.Add(value))
  End Function

  Friend Sub Import(ByVal sourceNodes As System.Xml.XmlNodeList)
    ' This code recreates the multibeam sections contained in the 
    ' supplied XmlNodeList into this collection.
    Dim sourceNode As XmlNode
    For Each sourceNode In sourceNodes
      With sourceNode
        Dim multibeamSection As New MultibeamSection
        ' Each node's children are passed in, not the node itself.
        multibeamSection.Import(.ChildNodes)
        Me.Add(multibeamSection)
      End With
    Next sourceNode
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    ' This code exports its multibeam sections to the 
    ' passed Xml TextWriter stream.
    If Me.Count > 0 Then
      With xmlTextWriter
        .WriteStartElement("MultibeamSections")
        For Each multibeamSection As MultibeamSection In Me
          multibeamSection.Export(xmlTextWriter)
        Next multibeamSection
        .WriteEndElement()
      End With
    End If
  End Sub

#End Region

#Region "Public methods/properties"

  Public ReadOnly Property HasMark3Sections() As Boolean
    Get
      ' This property returns True if this collection contains any P3xx format multibeam references
      For Each multibeamSection As MultibeamSection In Me
        ' The prefix test is case-sensitive.
        If multibeamSection.SectionReference.StartsWith("P") Then Return True
      Next multibeamSection
      Return False
    End Get
  End Property

  Public ReadOnly Property HasMark4Sections() As Boolean
    Get
      ' This property returns True if this collection contains any M4xx format multibeam references
      For Each multibeamSection As MultibeamSection In Me
        If multibeamSection.SectionReference.StartsWith("M") Then Return True
      Next multibeamSection
      Return False
    End Get
  End Property

  Public Overloads Function Mark3Reference(ByVal reference As String) As String
    ' This function returns the Mark3Reference (e.g. P100/115) given the Mark4Reference (e.g. M100115)
    ' Note this function does not check if the MultibeamSections collection contains Mark3Sections
    Return Mark3Reference(reference, False)
  End Function
  Public Overloads Function Mark3Reference(ByVal reference As String, ByVal checkForSections As Boolean) As String
    ' This function returns the Mark3Reference (e.g. P100/115) given the Mark4Reference (e.g. M100115)
    If reference.StartsWith("M") Then
      ' With the check on, a reference converts only when this collection already holds sections
      ' in the target format. Otherwise the input comes back unchanged.
      If Not checkForSections OrElse HasMark3Sections Then
        ' Depth is the three characters after the prefix and width is the last three, so anything
        ' in between is dropped. M100065115 gives P100/115. A reference shorter than four
        ' characters throws here.
        Dim depth As String = reference.Substring(1, 3)
        Dim width As String = reference.Substring(reference.Length - 3)
        Return "P" & depth & "/" & width
      End If
    End If
    ' If we get to this stage then we couldn't extract a Mark3Reference, so just return the input reference
    Return reference
  End Function

  Public Overloads Function Mark4Reference(ByVal reference As String) As String
    ' This function returns the Mark4Reference (e.g. M100115) given the Mark3Reference (e.g. P100/115)
    ' Note this function does not check if the MultibeamSections collection contains Mark4Sections
    Return Mark4Reference(reference, False)
  End Function
  Public Overloads Function Mark4Reference(ByVal reference As String, ByVal checkForSections As Boolean) As String
    ' This function returns the Mark4Reference (e.g. M100115) given the Mark3Reference (e.g. P100/115)
    If reference.StartsWith("P") Then
      ' With the check on, a reference converts only when this collection already holds M-format
      ' sections. Otherwise the input comes back unchanged.
      If Not checkForSections OrElse HasMark4Sections Then
        Dim depth As String = reference.Substring(1, 3)
        Dim height As String
        Dim width As String = reference.Substring(reference.Length - 3)
        ' CInt throws if the three depth characters are not numeric. Depths below 300 get height
        ' 065.
        If CInt(depth) >= 300 Then
          If width = "225" OrElse width = "300" Then
            height = "095"
          Else
            height = "095"
          End If
        Else
          height = "065"
        End If

        ' Widths not listed here pass through unchanged. For example, P265/225 becomes M265065220,
        ' and P100/115 becomes M100065115.
        Select Case width
          Case "145" : width = "140"
          Case "155" : width = "150"
          Case "165", "170" : width = "160"
          Case "190" : width = "180"
          Case "225"
            ' Width 225 is the only one whose new value depends on depth.
            If depth = "265" Then
              width = "220"
            Else
              width = "200"
            End If
          Case "230" : width = "220"
          Case "255" : width = "250"
          Case "300" : width = "270"
        End Select
        Return "M" & depth & height & width
      End If
    End If
    ' If we get to this stage then we couldn't extract a Mark4Reference, so just return the input reference
    Return reference
  End Function

  Public ReadOnly Property MinimumSpanForP3xxSections_mm() As Double
    Get
      Return _minimumSpanForP3xxSections_mm
    End Get
  End Property

#End Region

End Class
