' Models one rail: its id, sheeting dimension, distance along the member, start and end points,
' section size, and the support, stay and anti-sag data attached to it. Import reads the numeric
' and id values from attributes and the rest from named child elements, each passed to the
' matching sub-object. Export writes the same data back in a fixed order inside one element. The
' extent properties bound the rail by its two end points only.
Imports System.Xml

Public Class Rail

    Private _parent As Rails
    Public Property Parent() As Rails
        Get
            Return _parent
        End Get
        Set(ByVal value As Rails)
            _parent = value
        End Set
    End Property

    Private _memberId As String
    Public Property MemberId() As String
        Get
            Return _memberId
        End Get
        Set(ByVal value As String)
            _memberId = value
        End Set
    End Property

    Private _sheetingDimension_mm As Double
    Public Property SheetingDimension_mm() As Double
        Get
            Return _sheetingDimension_mm
        End Get
        Set(ByVal value As Double)
            _sheetingDimension_mm = value
        End Set
    End Property

    Private _distanceAlongMember_mm As Double
    Public Property DistanceAlongMember_mm() As Double
        Get
            Return _distanceAlongMember_mm
        End Get
        Set(ByVal value As Double)
            _distanceAlongMember_mm = value
        End Set
    End Property

    Private _startCoordinates_mm As Coordinates
    Public Property StartCoordinates_mm() As Coordinates
        Get
            Return _startCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _startCoordinates_mm = value
        End Set
    End Property

    Private _endCoordinates_mm As Coordinates
    Public Property EndCoordinates_mm() As Coordinates
        Get
            Return _endCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _endCoordinates_mm = value
        End Set
    End Property

    Private _sectionSize As SectionSize
    Public Property SectionSize() As SectionSize
        Get
            Return _sectionSize
        End Get
        Set(ByVal value As SectionSize)
            _sectionSize = value
        End Set
    End Property

    Private _supportMembers As SupportMembers
    Public Property SupportMembers() As SupportMembers
        Get
            Return _supportMembers
        End Get
        Set(ByVal value As SupportMembers)
            _supportMembers = value
        End Set
    End Property

    Private _stayMembers As StayMembers
    Public Property StayMembers() As StayMembers
        Get
            Return _stayMembers
        End Get
        Set(ByVal value As StayMembers)
            _stayMembers = value
        End Set
    End Property

    Private _antiSagComponents As AntiSagComponents
    Public Property AntiSagComponents() As AntiSagComponents
        Get
            Return _antiSagComponents
        End Get
        Set(ByVal value As AntiSagComponents)
            _antiSagComponents = value
        End Set
    End Property

    ''' <summary>
    ''' Every sub-object is created here, so Import fills them in place and Export can write them
    ''' even when the XML lacked the matching element; only SupportMembers gets a back-reference to
    ''' this rail.
    ''' </summary>
    Public Sub New()
        _startCoordinates_mm = New Coordinates
        _endCoordinates_mm = New Coordinates
        _sectionSize = New SectionSize
        _supportMembers = New SupportMembers
        _supportMembers.Parent = Me
        _stayMembers = New StayMembers
        _antiSagComponents = New AntiSagComponents
    End Sub

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        For Each sourceAttribute As XmlAttribute In sourceAttributes
            With sourceAttribute
                Select Case .Name
                    Case "Id"
                        _memberId = .InnerText
                    Case "SheetingDim"
                        ' CDbl parses with the current culture, as ToString does in Export, so
                        ' reading and writing agree only under the same culture settings; a
                        ' non-numeric value throws.
                        _sheetingDimension_mm = CDbl(.InnerText)
                    Case "DistAlongMember"
                        _distanceAlongMember_mm = CDbl(.InnerText)
                End Select
            End With
        Next
        ' Child elements are matched by name in any order, and unknown names are skipped; a
        ' missing element leaves the object created in the constructor in place.
        For Each sourceNode As XmlNode In sourceNodes
            With sourceNode
                Select Case .Name
                    Case "StartCoords"
                        _startCoordinates_mm.Import(.Attributes)
                    Case "EndCoords"
                        _endCoordinates_mm.Import(.Attributes)
                    Case "SectionSize"
                        _sectionSize.Import(.Attributes)
                    Case "SupportMemberId"
                        ' Support and stay ids arrive as the text of their elements, so each
                        ' occurrence is passed separately to its collection's Import.
                        _supportMembers.Import(.InnerText)
                    Case "StayMemberId"
                        _stayMembers.Import(.InnerText)
                    Case "AntiSagComponents"
                        _antiSagComponents.Import(.Attributes)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            ' Each rail is written as an element named Rails, with its id, sheeting dimension and
            ' distance along the member as attributes.
            .WriteStartElement("Rails")
            .WriteAttributeString("Id", _memberId)
            .WriteAttributeString("SheetingDim", _sheetingDimension_mm.ToString)
            .WriteAttributeString("DistAlongMember", _distanceAlongMember_mm.ToString)
            ' The StartCoords and EndCoords wrappers are opened and closed here around
            ' Coordinates.Export, matching the element names Import reads them from.
            .WriteStartElement("StartCoords")
            _startCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            .WriteStartElement("EndCoords")
            _endCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            ' The remaining sub-objects follow in the same order as Import's cases, though Import
            ' does not depend on that order.
            _sectionSize.Export(xmlTextWriter)
            _supportMembers.Export(xmlTextWriter)
            _stayMembers.Export(xmlTextWriter)
            _antiSagComponents.Export(xmlTextWriter)
            .WriteEndElement()
        End With
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Bounds use only the two end points, so a rail running from x 1000 to x 250 gives a
            ' minimum of 250 and a maximum of 1000; the section's own size is not included.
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

    ''' <summary>
    ''' The maximum extents work the same way, again from the start and end coordinates alone.
    ''' </summary>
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

End Class
