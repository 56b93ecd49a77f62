Imports TallaTra.Drawing.Shapes
Imports System.Xml

''' <summary>
''' Holds the dimensions of one section under its reference. Import and Export use the same
''' element names, so an exported section reads back into the same fields.
''' </summary>
Public Class UniversalSection
    Private _parent As Object = Nothing
    Private _sectionReference As String
    Private _sectionDepth_mm As Single ' mm equivalent to the depth of web
    Private _flangeWidth_mm As Single ' mm flange width
    Private _flangeThickness_mm As Single ' mm equivalent to the flange thickness
    Private _webThickness_mm As Single ' mm equivalent to the web thickness
    Private _rootRadius_mm As Single ' mm equivalent to the root radius


    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property SectionReference() As String
        Get
            Return _sectionReference
        End Get
        Set(ByVal Value As String)
            _sectionReference = Value
        End Set
    End Property
    Public Property SectionDepth_mm() As Single
        Get
            Return _sectionDepth_mm
        End Get
        Set(ByVal Value As Single)
            _sectionDepth_mm = Value
        End Set
    End Property
    Public Property FlangeWidth_mm() As Single ' mm flange width
        Get
            Return _flangeWidth_mm
        End Get
        Set(ByVal Value As Single)
            _flangeWidth_mm = Value
        End Set
    End Property

    Public Property FlangeThickness_mm() As Single ' mm equivalent to the flange thickness
        Get
            Return _flangeThickness_mm
        End Get
        Set(ByVal Value As Single)
            _flangeThickness_mm = Value
        End Set
    End Property

    Public Property WebThickness_mm() As Single ' mm equivalent to the web thickness
        Get
            Return _webThickness_mm
        End Get
        Set(ByVal Value As Single)
            _webThickness_mm = Value
        End Set
    End Property

    Public Property RootRadius_mm() As Single ' mm equivalent to the root radius
        Get
            Return _rootRadius_mm
        End Get
        Set(ByVal Value As Single)
            _rootRadius_mm = Value
        End Set
    End Property


    ''' <summary>
    ''' Matches child elements by name, so their order does not matter. Unknown names are
    ''' ignored, and a missing element leaves its field unchanged (0 on a new section). Numbers
    ''' are parsed with the invariant culture's decimal point, whatever the machine's culture.
    ''' </summary>
    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        For Each thisNode As XmlNode In sourceNodes
            With thisNode
                Select Case .Name
                    Case "SectionReference"
                        _sectionReference = .InnerText
                    Case "SectionDepth_mm"
                        _sectionDepth_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "FlangeWidth_mm"
                        _flangeWidth_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "FlangeThickness_mm"
                        _flangeThickness_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "WebThickness_mm"
                        _webThickness_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "RootRadius_mm"
                        _rootRadius_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                End Select
            End With
        Next
    End Sub
    ''' <summary>
    ''' Numbers are written with the invariant culture, so a file written under one decimal
    ''' separator reads back correctly under any other.
    ''' </summary>
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("Section")
            .WriteElementString("SectionReference", _sectionReference)
            .WriteElementString("SectionDepth_mm", _sectionDepth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("FlangeWidth_mm", _flangeWidth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("FlangeThickness_mm", _flangeThickness_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("WebThickness_mm", _webThickness_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("RootRadius_mm", _rootRadius_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteEndElement()
        End With
    End Sub


    ''' <summary>
    ''' Returns the reference so lists and grids show the section by name. Returns Nothing until
    ''' a reference is set.
    ''' </summary>
    Public Overrides Function toString() As String
        Return _sectionReference
    End Function
End Class
