' Stores column sections and exposes them to a property editor. The two adaptors hold a live
' reference to a section or to the collection, and each property reads or writes straight through
' it without keeping a copy. The collection keeps sections in insertion order and finds them by
' position or by reference. On import, each XML node becomes a new section filled from the node's
' children and then appended. On export, a wrapper element is written and each section writes its
' own element inside it.
Imports TallaTra.Drawing.Shapes
Imports System.Xml
Imports System.ComponentModel


''' <summary>
''' The TypeConverter attribute names UniversalColumnSectionUISort, whose SortOrder lists this
''' adaptor's property names.
''' </summary>
<TypeConverter(GetType(UniversalColumnSectionUISort))> _
Public Class UniversalColumnSectionUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' Every property forwards to this section, so an edit lands on it at once; a Nothing section
    ''' makes every property access throw.
    ''' </summary>
    Private _universalColumnSection As UniversalColumnSection

    <Description("This section's reference"), DisplayName("Section Reference")> _
    Public Property SectionReference() As String
        Get
            Return _universalColumnSection.SectionReference
        End Get
        Set(ByVal Value As String)
            _universalColumnSection.SectionReference = Value
        End Set
    End Property
    <DisplayName("Section Depth (mm)")> _
Public Property SectionDepth_mm() As Single
        Get
            Return _universalColumnSection.SectionDepth_mm
        End Get
        Set(ByVal Value As Single)
            _universalColumnSection.SectionDepth_mm = Value
        End Set
    End Property

    <DisplayName("Flange Width (mm)")> _
    Public Property FlangeWidth_mm() As Single ' mm flange width
        Get
            Return _universalColumnSection.FlangeWidth_mm
        End Get
        Set(ByVal Value As Single)
            _universalColumnSection.FlangeWidth_mm = Value
        End Set
    End Property

    <DisplayName("Flange Thickness (mm)")> _
    Public Property FlangeThickness_mm() As Single ' mm equivalent to the flange thickness
        Get
            Return _universalColumnSection.FlangeThickness_mm
        End Get
        Set(ByVal Value As Single)
            _universalColumnSection.FlangeThickness_mm = Value
        End Set
    End Property

    <DisplayName("Web Thickness (mm)")> _
  Public Property WebThickness_mm() As Single ' mm equivalent to the web thickness
        Get
            Return _universalColumnSection.WebThickness_mm
        End Get
        Set(ByVal Value As Single)
            _universalColumnSection.WebThickness_mm = Value
        End Set
    End Property

    <DisplayName("Root Radius (mm)")> _
    Public Property RootRadius_mm() As Single ' mm equivalent to the root radius
        Get
            Return _universalColumnSection.RootRadius_mm
        End Get
        Set(ByVal Value As Single)
            _universalColumnSection.RootRadius_mm = Value
        End Set
    End Property


    Public Sub New(ByVal universalColumnSection As UniversalColumnSection)
        _universalColumnSection = universalColumnSection
    End Sub

End Class

Friend Class UniversalColumnSectionUISort
    Inherits BaseSorter

    Public Sub New()
        ' These strings must match the adaptor's property names exactly, and the compiler does not
        ' check them.
        Me.SortOrder = New String() {"SectionReference", _
                                    "SectionDepth_mm", _
                                    "FlangeWidth_mm", _
                                    "FlangeThickness_mm", _
                                    "WebThickness_mm", _
                                    "RootRadius_mm"}
    End Sub

End Class


<TypeConverter(GetType(UniversalColumnSectionsUISort))> _
Public Class UniversalColumnSectionsUIAdaptor
    Inherits DisplayNameObject

    Private _universalColumnSections As UniversalColumnSections
    <DisplayName("Universal Column Count")> _
    Public ReadOnly Property Count() As Integer
        Get
            ' Read live from the collection, so it follows later Add or Import calls without
            ' refreshing the adaptor.
            Return _universalColumnSections.Count
        End Get

    End Property

    Public Sub New(ByVal UniversalColumnSections As UniversalColumnSections)
        _universalColumnSections = UniversalColumnSections
    End Sub

End Class


Friend Class UniversalColumnSectionsUISort
    Inherits BaseSorter

    Public Sub New()
        Me.SortOrder = New String() {"Count"}
    End Sub

End Class

Public Class UniversalColumnSections
    Inherits System.Collections.CollectionBase
    Private _parent As Object

    ''' <summary>
    ''' XmlIgnore keeps XmlSerializer from writing this back-reference, and Export never writes it
    ''' either.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property


    Public Sub New()
        _parent = Nothing
    End Sub

    Public Sub New(ByVal parent As Object)
        ' Chaining to the parameterless constructor first clears _parent, and then it is
        ' overwritten with the supplied parent.
        Me.New()
        _parent = parent
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As UniversalColumnSection
        Get
            ' An index outside 0 to Count - 1 makes the underlying list throw, so this getter does
            ' not return Nothing for a bad index.
            Return CType(Me.List(index), UniversalColumnSection)
        End Get

    End Property

    Default Public ReadOnly Property Item(ByVal sectionReference As String) As UniversalColumnSection
        Get
            ' A linear scan that returns the first match, so a later section with a duplicate
            ' reference cannot be reached this way. VB's = treats Nothing and "" as equal, so
            ' looking up "" also finds a section whose reference was never set.
            For Each universalColumnSection As UniversalColumnSection In Me
                If universalColumnSection.SectionReference = sectionReference Then
                    Return universalColumnSection
                End If
            Next
            Return Nothing
        End Get

    End Property

    Public Function Add(ByVal value As UniversalColumnSection) As Integer
        ' No duplicate check; the return value is the new item's zero-based position.
        Return MyBase.List.Add(value)

    End Function

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)

        ' Each node yields exactly one section, appended in document order after any existing
        ' items, so importing twice doubles the contents.
        For Each thisNode As XmlNode In sourceNodes
            With thisNode
                Dim newUniversalColumnSection As New UniversalColumnSection
                newUniversalColumnSection.Import(.ChildNodes)
                Me.Add(newUniversalColumnSection)
            End With
        Next
    End Sub


    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        ' An empty collection writes nothing at all, not even an empty wrapper element.
        If Count > 0 Then
            With xmlTextWriter
                .WriteStartElement("UniversalColumnSections")

                For Each universalColumn As UniversalColumnSection In Me
                    universalColumn.Export(xmlTextWriter)
                Next
                .WriteEndElement()
            End With
        End If

    End Sub


End Class


''' <summary>
''' Adds no members; it exists so that the collection and adaptors are typed to column sections
''' rather than to any UniversalSection.
''' </summary>
Public Class UniversalColumnSection
    Inherits UniversalSection

End Class
