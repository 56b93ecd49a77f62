' Models one gable post with the same data and XML layout as a column, but under its own element
' name and its own split enum. Import fills the ID, section name and orientation from attributes,
' and the end points and optional split from child nodes. Export writes those back in the form
' Import reads. The six extent properties give the lower and higher end-point value per axis for
' GablePostList to combine.
Imports TallaTra.Solrorel.Sections
Imports System.Xml

Public Class GablePost

#Region "Enumerations"
    ''' <summary>
    ''' Separate from Column's enum of the same name, so values of the two are not interchangeable.
    ''' Omitted is the starting value and suppresses the split elements on Export.
    ''' </summary>
    Public Enum SplitSideTypes
        Omitted = 0
        Outside = 1
        Inside = 2
    End Enum
#End Region

#Region "Private Fields"
    Private _memberId As String
    Private _sectionName As String
    Private _columnOrientation_degrees As Short
    ''' <summary>
    ''' Both end points exist from construction, so Import and Export can call into them without a
    ''' null check, and the empty constructor relies on this.
    ''' </summary>
    Private _startCoordinates_mm As New Coordinates
    Private _endCoordinates_mm As New Coordinates
    Private _splitLevel_mm As Double
    Private _splitSide As SplitSideTypes
#End Region

#Region "Public Accessors"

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

    Public Property SplitLevel_mm() As Double
        Get
            Return _splitLevel_mm
        End Get
        Set(ByVal Value As Double)
            _splitLevel_mm = Value
        End Set
    End Property

    Public Property SplitSide() As SplitSideTypes
        Get
            Return _splitSide
        End Get
        Set(ByVal Value As SplitSideTypes)
            _splitSide = Value
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Methods"

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)

        Dim attribute As XmlAttribute

        ' Attribute names are matched case-sensitively, and any other attribute is ignored.
        ' Orientation must be text that CShort accepts, or the conversion throws.
        For Each attribute In sourceAttributes
            With attribute
                Select Case .Name

                    Case "Id"
                        _memberId = .InnerText
                    Case "SectionName"
                        _sectionName = .InnerText
                    Case "Orientation"
                        _columnOrientation_degrees = CShort(.InnerText)

                End Select
            End With
        Next

        Dim node As XmlNode
        For Each node In sourceNodes
            With node
                Select Case .Name
                    Case "StartCoords"
                        _startCoordinates_mm.Import(node.Attributes)
                    Case "EndCoords"
                        _endCoordinates_mm.Import(node.Attributes)
                    Case "SplitLevel"
                        ' CDbl here and ToString in Export both follow the current culture, so the
                        ' value round-trips only under the same culture.
                        _splitLevel_mm = CDbl(.InnerText)
                    Case "SplitSide"
                        ' Any other text leaves _splitSide unchanged, so a new post stays Omitted.
                        Select Case .InnerText
                            Case "Outside" : _splitSide = SplitSideTypes.Outside
                            Case "Inside" : _splitSide = SplitSideTypes.Inside
                        End Select
                End Select
            End With
        Next

    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

        With xmlTextWriter

            ' Each post writes one GablePostList element, whose attribute and child names are the
            ' ones Import matches.
            .WriteStartElement("GablePostList")

            .WriteAttributeString("Id", _memberId)

            .WriteAttributeString("SectionName", _sectionName)
            .WriteAttributeString("Orientation", _columnOrientation_degrees.ToString)

            .WriteStartElement("StartCoords")
            _startCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()

            .WriteStartElement("EndCoords")
            _endCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()

            ' With no split side, neither split element is written, so a re-imported post gets
            ' split level 0. The enum's ToString gives Outside or Inside, the texts Import
            ' accepts.
            If (_splitSide <> SplitSideTypes.Omitted) Then
                .WriteElementString("SplitLevel", _splitLevel_mm.ToString)
                .WriteElementString("SplitSide", _splitSide.ToString)
            End If

            .WriteEndElement()

        End With

    End Sub
#End Region

#Region "Public Accessors"
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' The lesser of the two end points, whichever is the start: a post from x 9000 to x
            ' 3000 gives 3000 here and 9000 from the matching maximum.
            Return (Math.Min(_startCoordinates_mm.x, _endCoordinates_mm.x))
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Return (Math.Min(_startCoordinates_mm.y, _endCoordinates_mm.y))
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Return (Math.Min(_startCoordinates_mm.z, _endCoordinates_mm.z))
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Return (Math.Max(_startCoordinates_mm.x, _endCoordinates_mm.x))
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Return (Math.Max(_startCoordinates_mm.y, _endCoordinates_mm.y))
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Return (Math.Max(_startCoordinates_mm.z, _endCoordinates_mm.z))
        End Get
    End Property
#End Region

End Class
