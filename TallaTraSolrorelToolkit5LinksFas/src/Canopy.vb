' Holds one member's identifier, section name, and start and end points in millimetres, and reads
' them from and writes them back to XML. The constructor creates both coordinate objects first, so
' Import can fill them in place and the bounding properties can read them. Import reads the
' member's own attributes, then looks among the child nodes for StartCoords and EndCoords and lets
' each coordinate object read that node's attributes. Export writes the same names back inside a
' CanopyList element. The Minimum and Maximum properties give the member's extent along each axis
' from its two end points.
Imports System.Xml

''' <summary>
''' Stores a Canopy
''' </summary>
Public Class Canopy
    'Stored Part Attributes
    Private _memberId As String
    Private _sectionName As String

    'Stored Part Coordinates
    Private _startCoordinates_mm As Coordinates
    Private _endCoordinates_mm As Coordinates

    '-----------------------------------------------------------------------
    'Public Property Declarations
    '-----------------------------------------------------------------------
    'Attributes-------------------------------------------------------------
    ''' <summary>
    ''' Id attribute
    ''' </summary>
    ''' <remarks>Read-Write Property</remarks>
    Public Property MemberId() As String
        Get
            Return _memberId
        End Get
        Set(ByVal value As String)
            _memberId = value
        End Set
    End Property

    'Dimensions-------------------------------------------------------------
    Public Property SectionName() As String
        Get
            Return _sectionName
        End Get
        Set(ByVal value As String)
            _sectionName = value
        End Set
    End Property

    '-----------------------------------------------------------------------
    'Coordinates and dimensions
    '-----------------------------------------------------------------------
    ''' <summary>
    ''' Start coordinates of part
    ''' </summary>
    ''' <remarks>Read-Write Property</remarks>
    Public Property StartCoordinates_mm() As Coordinates
        Get
            Return _startCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _startCoordinates_mm = value
        End Set
    End Property
    ''' <summary>
    ''' EndCoordinates of part
    ''' </summary>
    ''' <remarks>Read-Write Property</remarks>
    Public Property EndCoordinates_mm() As Coordinates
        Get
            Return _endCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _endCoordinates_mm = value
        End Set
    End Property

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Each bound compares only the two end points on one axis, so it does not matter which
            ' point is start and which is end: start X 500 and end X 200 give a minimum of 200
            ' here and a maximum of 500 below.
            Return Math.Min(_startCoordinates_mm.X, _endCoordinates_mm.X)
        End Get
    End Property
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.Y, _endCoordinates_mm.Y)
        End Get
    End Property
    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.Z, _endCoordinates_mm.Z)
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.X, _endCoordinates_mm.X)
        End Get
    End Property
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.Y, _endCoordinates_mm.Y)
        End Get
    End Property
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.Z, _endCoordinates_mm.Z)
        End Get
    End Property

    '-----------------------------------------------------------------------
    'Friend Methods
    '-----------------------------------------------------------------------
    'Import
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        ' Attribute names other than Id and SectionName are skipped, and a missing one leaves its
        ' field at the earlier value, which is Nothing for a new canopy.
        For Each XmlAttributes As XmlAttribute In sourceAttributes
            With XmlAttributes
                Select Case .Name
                    Case "Id"
                        _memberId = .InnerText
                    Case "SectionName"
                        _sectionName = .InnerText
                End Select
            End With
        Next
        For Each xmlNode As XmlNode In sourceNodes
            With xmlNode
                Select Case .Name
                    Case "StartCoords"
                        ' Child nodes with other names are ignored, and a canopy without
                        ' StartCoords or EndCoords keeps the coordinate objects it was constructed
                        ' with.
                        _startCoordinates_mm.Import(.Attributes)
                    Case "EndCoords"
                        _endCoordinates_mm.Import(.Attributes)
                End Select
            End With
        Next
    End Sub


    '-----------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        With xmlTextWriter
            ' Element and attribute names here mirror the ones Import reads, with the coordinates
            ' nested as child elements, so the output of Export can be fed back to Import; the Id
            ' attribute is written from MemberId.
            .WriteStartElement("CanopyList")
            .WriteAttributeString("Id", _memberId)
            .WriteAttributeString("SectionName", _sectionName)
            .WriteStartElement("StartCoords")
            ' The coordinate object writes its values into the element opened just above, so each
            ' WriteStartElement must stay paired with its WriteEndElement around the call.
            _startCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            .WriteStartElement("EndCoords")
            _endCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Both coordinate fields must exist before Import or any bounding property runs, because
    ''' neither of them checks for Nothing.
    ''' </summary>
    Public Sub New()
        _startCoordinates_mm = New Coordinates
        _endCoordinates_mm = New Coordinates
    End Sub
End Class
