''' <summary>
''' Describes one sleeve on a member: its distance along the member and its length in millimetres, a
''' centre point and a section size. It is written as one Sleeves element with a CentreCoords child
''' and a SectionSize child. The constructor creates both child objects, so Import can fill them
''' from child nodes and Export can write them even when the XML had neither.
''' </summary>
Public Class Sleeve
    Private _distanceAlongMember_mm As Double
    Public Property DistanceAlongMember_mm() As Double
        Get
            Return _distanceAlongMember_mm
        End Get
        Set(ByVal Value As Double)
            _distanceAlongMember_mm = Value
        End Set
    End Property

    Private _length_mm As Double
    Public Property Length_mm() As Double
        Get
            Return _length_mm
        End Get
        Set(ByVal Value As Double)
            _length_mm = Value
        End Set
    End Property

    Private _centreCoordinates_mm As Coordinates
    Public Property CentreCoordinates_mm() As Coordinates
        Get
            Return _centreCoordinates_mm
        End Get
        Set(ByVal Value As Coordinates)
            _centreCoordinates_mm = Value
        End Set
    End Property

    Private _sectionSize As SectionSize
    Public Property SectionSize() As SectionSize
        Get
            Return _sectionSize
        End Get
        Set(ByVal Value As SectionSize)
            _sectionSize = Value
        End Set
    End Property

    Friend Sub Import(ByVal sourceAttributes As System.Xml.XmlAttributeCollection, ByVal sourceNodes As System.Xml.XmlNodeList)
        For Each a As System.Xml.XmlAttribute In sourceAttributes
            With a
                Select Case .Name
                    Case "DistAlongMember"
                        ' The attribute text is converted implicitly to Double, so non-numeric
                        ' text throws.
                        _distanceAlongMember_mm = .InnerText
                    Case "Length"
                        _length_mm = .InnerText
                End Select
            End With
        Next

        For Each a As System.Xml.XmlNode In sourceNodes
            With a
                Select Case .Name
                    Case "CentreCoords"
                        ' Coordinates reads only the XCoord, YCoord and ZCoord attributes, so any
                        ' axis that is missing stays zero.
                        _centreCoordinates_mm.Import(.Attributes)
                    Case "SectionSize"
                        ' If several SectionSize nodes appear, each later one overwrites the
                        ' attributes it carries.
                        _sectionSize.Import(.Attributes)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("Sleeves")
            .WriteAttributeString("DistAlongMember", _distanceAlongMember_mm.ToString)
            .WriteAttributeString("Length", _length_mm.ToString)

            .WriteStartElement("CentreCoords")
            ' Coordinates.Export writes only attributes, so the CentreCoords element around them
            ' is opened and closed here. SectionSize.Export writes its own element.
            _centreCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()

            _sectionSize.Export(xmlTextWriter)

            .WriteEndElement()
        End With
    End Sub

    Public Sub New()
        _centreCoordinates_mm = New Coordinates
        _sectionSize = New SectionSize
    End Sub
End Class
