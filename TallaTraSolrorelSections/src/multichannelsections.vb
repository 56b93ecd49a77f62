' Holds multichannel section data and moves it to and from XML. MultichannelSections is a typed
' list over CollectionBase, with lookup by index or by section reference. Its Import turns each
' given node into a new MultichannelSection by handing that node's children to the section's
' Import. Its Export wraps the output of each section in one MultichannelSections element.
' MultichannelSection is a plain data holder whose Import and Export must agree on element names
' for a file to read back.
Imports System.Xml.Serialization
Imports System.Xml


'*** a collection of MultichannelSection ***

Public Class MultichannelSections
    Inherits CollectionBase

    Private _parent As Object = Nothing

    ''' <summary>
    ''' XmlIgnore keeps the untyped owner reference out of XmlSerializer output.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return (_parent)
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal parentObject As Object)
        Me.New()
        Me._parent = parentObject
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As MultichannelSection
        Get
            ' An index out of range throws ArgumentOutOfRangeException from the underlying list.
            Return DirectCast(List(index), MultichannelSection)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal sectionReference As String) As MultichannelSection
        Get

            ' A linear scan that returns the first section whose reference matches, so with
            ' duplicate references the later ones cannot be reached here; with no match the getter
            ' ends and returns Nothing.
            For Each multichannelSection As MultichannelSection In Me
                If multichannelSection.SectionReference = sectionReference Then
                    Return multichannelSection
                End If
            Next

        End Get
    End Property

    Public Function Add(ByVal value As MultichannelSection) As Integer
        ' Duplicate references are accepted, and the section's Parent is left as it was.
        Dim newIndex As Integer = List.Add(value)
        Return newIndex
    End Function

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        Dim sourceNode As XmlNode
        ' Each node becomes one new section appended at the end, in document order, and the outer
        ' node's own name is not checked. Existing items are kept, so importing twice duplicates
        ' them.
        For Each sourceNode In sourceNodes
            With sourceNode
                Dim multichannelSection As New MultichannelSection()
                multichannelSection.Import(.ChildNodes)
                Me.Add(multichannelSection)
            End With
        Next
    End Sub

    Public Sub Export(ByVal writer As XmlTextWriter)
        ' An empty collection writes nothing, not even an empty MultichannelSections element, so a
        ' reader must treat that element as optional.
        If Count > 0 Then
            With writer
                .WriteStartElement("MultichannelSections")
                For Each multichannelSection As MultichannelSection In Me
                    multichannelSection.Export(writer)
                Next
                .WriteEndElement()
            End With
        End If
    End Sub
End Class

'*** MultichannelSection ***

Public Class MultichannelSection

    Private _parent As Object = Nothing
    ''' <summary>
    ''' The dimensions stay 0 and the reference stays Nothing until Import or a setter changes them.
    ''' </summary>
    Private _sectionReference As String
    Private _sectionDepth_mm As Single
    Private _flangeWidth_mm As Single
    Private _thickness_mm As Single
    Private _lipHeight_mm As Single
    Private _arcRadiusOuter_mm As Single
    Private _arcRadiusInner_mm As Single


    ''' <summary>
    ''' The collection's Add and Import do not set this, so it stays Nothing unless the caller
    ''' assigns it.
    ''' </summary>
    Public Property Parent() As Object
        Get
            Return (_parent)
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property SectionReference() As String
        Get
            Return _sectionReference
        End Get
        Set(ByVal value As String)
            _sectionReference = value
        End Set
    End Property

    Public Property SectionDepth_mm() As Single
        Get
            Return _sectionDepth_mm
        End Get
        Set(ByVal value As Single)
            _sectionDepth_mm = value
        End Set
    End Property

    Public Property FlangeWidth_mm() As Single
        Get
            Return _flangeWidth_mm
        End Get
        Set(ByVal value As Single)
            _flangeWidth_mm = value
        End Set
    End Property

    Public Property Thickness_mm() As Single
        Get
            Return _thickness_mm
        End Get
        Set(ByVal value As Single)
            _thickness_mm = value
        End Set
    End Property

    Public Property LipHeight_mm() As Single
        Get
            Return _lipHeight_mm
        End Get
        Set(ByVal value As Single)
            _lipHeight_mm = value
        End Set
    End Property

    Public Property ArcRadiusOuter_mm() As Single
        Get
            Return _arcRadiusOuter_mm
        End Get
        Set(ByVal value As Single)
            _arcRadiusOuter_mm = value
        End Set
    End Property

    Public Property ArcRadiusInner_mm() As Single
        Get
            Return _arcRadiusInner_mm
        End Get
        Set(ByVal value As Single)
            _arcRadiusInner_mm = value
        End Set
    End Property

    ''' <summary>
    ''' Fills this instance in place from the children of one section node; the children's order
    ''' does not matter, because each one is matched by name.
    ''' </summary>
    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        Dim sourceNode As XmlNode
        Dim nodeName As String
        For Each sourceNode In sourceNodes
            With sourceNode
                nodeName = .Name
                ' Element names not listed here are ignored, and a missing element leaves its
                ' field unchanged; if a name repeats, the last one wins.
                Select Case nodeName
                    Case "SectionReference"
                        ' The raw text is taken as it stands, with any surrounding whitespace
                        ' kept.
                        _sectionReference = .InnerText
                    Case "SectionDepth_mm"
                        ' The text is parsed with the invariant culture, whatever the
                        ' machine's culture. Empty or non-numeric text throws. Sections
                        ' imported before the failing node stay in the list, and the failing
                        ' one is not added.
                        _sectionDepth_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "FlangeWidth_mm"
                        _flangeWidth_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "Thickness_mm"
                        _thickness_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "LipHeight_mm"
                        _lipHeight_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "ArcRadiusOuter_mm"
                        _arcRadiusOuter_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                    Case "ArcRadiusInner_mm"
                        _arcRadiusInner_mm = Single.Parse(.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Element names here must match the Case labels in Import, or the value is skipped on
    ''' reading. ToString uses the invariant culture, so a file reads back as written under
    ''' any number format.
    ''' </summary>
    Public Sub Export(ByVal writer As XmlTextWriter)
        With writer
            ' Writes one Section element per section, with its children in the same order as the
            ' Case labels in Import.
            .WriteStartElement("Section")
            .WriteElementString("SectionReference", _sectionReference)
            .WriteElementString("SectionDepth_mm", _sectionDepth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("FlangeWidth_mm", _flangeWidth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("Thickness_mm", _thickness_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("LipHeight_mm", _lipHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("ArcRadiusOuter_mm", _arcRadiusOuter_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteElementString("ArcRadiusInner_mm", _arcRadiusInner_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
            .WriteEndElement()
        End With
    End Sub
End Class
