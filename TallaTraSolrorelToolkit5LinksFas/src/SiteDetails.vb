' Holds site information for a building and reads and writes it as a Site XML element: location,
' survey reference, post code, orientation, altitude, ground levels and building gaps. Import
' dispatches each child by name, converting numeric text and passing the ground-level and
' building-gap text to their own collections. Export writes the scalar values first and then asks
' each collection to write itself.
Imports System
Imports System.Xml
Imports System.ComponentModel

Public Class SiteDetails
  Private _location As String
  Private _ordnanceSurveyReference As String
  Private _postCode As String
  Private _siteOrientation_Degree As Short
  Private _altitude_m As Double
  Private _siteGroundLevels As New SiteGroundLevels()
  Private _buildingGaps As New BuildingGaps()

  Enum BuildingFaces
    Face1
    Face2
    Face3
    Face4
  End Enum

  Public Property Location() As String
    Get
      Return _location
    End Get
    Set(ByVal Value As String)
      _location = Value
    End Set
  End Property
  Public Property OrdnanceSurveyReference() As String
    Get
      Return _ordnanceSurveyReference
    End Get
    Set(ByVal Value As String)
      _ordnanceSurveyReference = Value
    End Set
  End Property
  Public Property PostCode() As String
    Get
      Return _postCode
    End Get
    Set(ByVal Value As String)
      _postCode = Value
    End Set
  End Property
  Public Property SiteOrientation_Degree() As Short
    Get
      Return _siteOrientation_Degree
    End Get
    Set(ByVal Value As Short)
      _siteOrientation_Degree = Value
    End Set
  End Property
  Public Property Altitude_m() As Double
    Get
      Return _altitude_m
    End Get
    Set(ByVal Value As Double)
      _altitude_m = Value
    End Set
  End Property

  ''' <summary>
  ''' Browsable(False) keeps the two collections out of property-grid display.
  ''' </summary>
  <DefaultValue(False), Browsable(False)> _
  Public Property SiteGroundLevels() As SiteGroundLevels
    Get
      Return _siteGroundLevels
    End Get
    Set(ByVal Value As SiteGroundLevels)
      _siteGroundLevels = Value
    End Set
  End Property
  <DefaultValue(False), Browsable(False)> _
  Public Property BuildingGaps() As BuildingGaps
    Get
      Return _buildingGaps
    End Get
    Set(ByVal Value As BuildingGaps)
      _buildingGaps = Value
    End Set
  End Property

  ''' <summary>
  ''' Import the supplied XML.
  ''' </summary>
  ''' <param name="sourceNodes">XML to be imported.</param>
  Friend Sub Import(ByVal sourceNodes As XmlNodeList)
    For Each xmlNode As XmlNode In sourceNodes
      With xmlNode
        Select Case .Name
          Case "Location" : _location = .InnerText
          Case "OSReference" : _ordnanceSurveyReference = .InnerText
          Case "PostCode" : _postCode = .InnerText
          ' SiteOrientation and Altitude text are converted implicitly to Short and Double, so
          ' non-numeric or out-of-range text fails.
          Case "SiteOrientation" : _siteOrientation_Degree = .InnerText
          Case "Altitude" : _altitude_m = .InnerText
          Case "SiteGroundLevels" : _siteGroundLevels.Import(.InnerText)
          ' The whole element text, such as "150.0 200.0", goes to BuildingGaps.Import, which
          ' appends one gap per token. Importing into the same object twice therefore repeats the
          ' gaps.
          Case "BuildingGaps" : _buildingGaps.Import(.InnerText)
        End Select
      End With
    Next
  End Sub

  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
    With xmlTextWriter
      .WriteStartElement("Site")
      .WriteElementString("Location", _location)
      .WriteElementString("OSReference", _ordnanceSurveyReference)
      .WriteElementString("PostCode", _postCode)
      .WriteElementString("SiteOrientation", _siteOrientation_Degree.ToString)
      .WriteElementString("Altitude", _altitude_m.ToString)
      ' The collections write their own elements inside Site. BuildingGaps writes nothing when it
      ' has no items.
      _siteGroundLevels.Export(xmlTextWriter)
      _buildingGaps.Export(xmlTextWriter)
      .WriteEndElement() 'End Site
    End With
  End Sub
End Class
