' Loads, holds and saves a catalogue of structural steel sections. A single shared Sections object
' owns collections of universal beam, universal column, multibeam, eaves beam and multichannel
' sections, plus wind uplift modification factors. Sections.Import reads a sections XML file and a
' wind uplift XML file, each validated against a schema when one is given. It hands each
' collection's child nodes to that collection's own Import, and EavesBeamSection turns named child
' elements into millimetre values. Export walks the same tree back out through XmlTextWriter. The
' UI adaptor classes wrap these objects for property display, and a paired sorter class fixes the
' property order for each adaptor.
#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Collections
Imports System.Runtime.InteropServices

#End Region

#Region " Eaves Beam Section UI Adaptor "

''' <summary>
''' Presents one EavesBeamSection for display and editing. Every property reads from and writes to
''' the wrapped instance, so an edit made through the adaptor changes the section held in the
''' catalogue. The TypeConverter attribute ties the adaptor to EavesBeamSectionUISort.
''' </summary>
<TypeConverter(GetType(EavesBeamSectionUISort))> _
Public Class EavesBeamSectionUIAdaptor
  Inherits DisplayNameObject

#Region " Class member variables "

  ''' <summary>
  ''' Set only by the constructor and never replaced. It must not be Nothing, because every property
  ''' dereferences it.
  ''' </summary>
  Private _eavesBeamSection As EavesBeamSection

#End Region

#Region " Public interface "

  <Description("This section's reference")> _
  <DisplayName("Section Reference")> _
  Public Property SectionReference() As String
    Get
      Return _eavesBeamSection.SectionReference
    End Get
    Set(ByVal value As String)
      _eavesBeamSection.SectionReference = value
    End Set
  End Property
  ''' <summary>
  ''' None of the setters checks range: any Single, including zero or a negative value, is passed
  ''' straight to the section.
  ''' </summary>
  <DisplayName("Section Depth (mm)")> _
  Public Property SectionDepth_mm() As Single
    Get
      Return _eavesBeamSection.SectionDepth_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.SectionDepth_mm = value
    End Set
  End Property
  <DisplayName("Thickness (mm)")> _
  Public Property Thickness_mm() As Single
    Get
      Return _eavesBeamSection.Thickness_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.Thickness_mm = value
    End Set
  End Property
  <DisplayName("Top Flange Width (mm)")> _
  Public Property TopFlangeWidth_mm() As Single
    Get
      Return _eavesBeamSection.TopFlangeWidth_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.TopFlangeWidth_mm = value
    End Set
  End Property
  <DisplayName("Top Flange Lip Height (mm)")> _
  Public Property TopFlangeLipHeight_mm() As Single
    Get
      Return _eavesBeamSection.TopFlangeLipHeight_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.TopFlangeLipHeight_mm = value
    End Set
  End Property
  <DisplayName("Bottom Flange Width (mm)")> _
  Public Property BottomFlangeWidth_mm() As Single
    Get
      Return _eavesBeamSection.BottomFlangeWidth_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.BottomFlangeWidth_mm = value
    End Set
  End Property
  <DisplayName("Bottom Flange Lip Height (mm)")> _
  Public Property BottomFlangeLipHeight_mm() As Single
    Get
      Return _eavesBeamSection.BottomFlangeLipHeight_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.BottomFlangeLipHeight_mm = value
    End Set
  End Property
  <DisplayName("Web Height (mm)")> _
  Public Property WebHeight_mm() As Single
    Get
      Return _eavesBeamSection.WebHeight_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.WebHeight_mm = value
    End Set
  End Property
  <DisplayName("Web Centre (mm)")> _
  Public Property WebCentre_mm() As Single
    Get
      Return _eavesBeamSection.WebCentre_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.WebCentre_mm = value
    End Set
  End Property
  <DisplayName("Bottom Outer Web Height (mm)")> _
  Public Property BottomOuterWebHeight_mm() As Single
    Get
      Return _eavesBeamSection.BottomOuterWebHeight_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.BottomOuterWebHeight_mm = value
    End Set
  End Property
  <DisplayName("Arc Radius Outer (mm)")> _
  Public Property ArcRadiusOuter_mm() As Single
    Get
      Return _eavesBeamSection.ArcRadiusOuter_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.ArcRadiusOuter_mm = value
    End Set
  End Property
  <DisplayName("Arc Radius Inner (mm)")> _
  Public Property ArcRadiusInner_mm() As Single
    Get
      Return _eavesBeamSection.ArcRadiusInner_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.ArcRadiusInner_mm = value
    End Set
  End Property
  <DisplayName("Web Indent (mm)")> _
  Public Property WebIndent_mm() As Single
    Get
      Return _eavesBeamSection.WebIndent_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.WebIndent_mm = value
    End Set
  End Property
  <DisplayName("Top Outer Web Height (mm)")> _
  Public Property TopOuterWebHeight_mm() As Single
    Get
      Return _eavesBeamSection.TopOuterWebHeight_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.TopOuterWebHeight_mm = value
    End Set
  End Property
  <DisplayName("Web Indent Height (mm)")> _
  Public Property WebIndentHeight_mm() As Single
    Get
      Return _eavesBeamSection.WebIndentHeight_mm
    End Get
    Set(ByVal value As Single)
      _eavesBeamSection.WebIndentHeight_mm = value
    End Set
  End Property

#End Region

#Region " Class constructor "

  Public Sub New(ByVal eavesBeamSection As EavesBeamSection)
    _eavesBeamSection = eavesBeamSection
  End Sub

#End Region

End Class

#End Region

#Region " Eaves Beam Section Sorter "

''' <summary>
''' Supplies the order in which EavesBeamSectionUIAdaptor's properties are listed, through the
''' SortOrder array it fills.
''' </summary>
Friend Class EavesBeamSectionUISort
  Inherits BaseSorter

#Region " Class constructor "

  Public Sub New()
    ' Each string must match an adaptor property name exactly, so renaming a property means
    ' renaming it here as well.
    SortOrder = New String() {"SectionReference", _
                              "SectionDepth_mm", _
                              "Thickness_mm", _
                              "TopFlangeWidth_mm", _
                              "TopFlangeLipHeight_mm", _
                              "BottomFlangeWidth_mm", _
                              "BottomFlangeLipHeight_mm", _
                              "WebHeight_mm", _
                              "WebCentre_mm", _
                              "BottomOuterWebHeight_mm", _
                              "ArcRadiusOuter_mm", _
                              "ArcRadiusInner_mm", _
                              "WebIndent_mm", _
                              "TopOuterWebHeight_mm", _
                              "WebIndentHeight_mm" _
                             }

  End Sub


#End Region

End Class

#End Region

#Region " Eaves Beam Sections UI Adaptor "

''' <summary>
''' Shows only the number of eaves beam sections in a collection, not the sections themselves.
''' </summary>
<TypeConverter(GetType(EavesBeamSectionsUISort))> _
Public Class EavesBeamSectionsUIAdaptor
  Inherits DisplayNameObject

#Region " Class member variables "

  Private _eavesBeamSections As EavesBeamSections

#End Region

#Region " Public interface "

  <DisplayName("Eaves Beam Count")> _
  Public ReadOnly Property Count() As Integer
    Get
      ' Read from the collection on each call, so the value reflects any later Add or Import.
      Return _eavesBeamSections.Count
    End Get
  End Property

#End Region

#Region " Class constructor "

  Public Sub New(ByVal eavesBeamSections As EavesBeamSections)
    _eavesBeamSections = eavesBeamSections
  End Sub

#End Region

End Class

#End Region

#Region " Eaves Beam Sections Sorter "

Friend Class EavesBeamSectionsUISort
  Inherits BaseSorter

#Region " Class constructor "

  Public Sub New()
    ' Count is the adaptor's only property, so this is its whole display order.
    SortOrder = New String() {"Count"}

  End Sub


#End Region

End Class

#End Region

#Region " Eaves Beam Sections "

''' <summary>
''' Typed list of EavesBeamSection built on CollectionBase. Add records this collection as each
''' section's parent, and Import and Export convert the list to and from XML child elements.
''' </summary>
Public Class EavesBeamSections
  Inherits CollectionBase

#Region " Class member variables "

  ''' <summary>
  ''' Owner of the collection; the Sections setter sets it to the Sections object.
  ''' </summary>
  Private _parent As Object

#End Region

#Region " Public interface "

  ''' <summary>
  ''' XmlIgnore keeps XmlSerializer from following the back reference to the owner.
  ''' </summary>
  <Xml.Serialization.XmlIgnore()> _
  Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal value As Object)
      _parent = value
    End Set
  End Property
  Public Sub New()

    _parent = Nothing

  End Sub
  ''' <summary>
  ''' Runs the parameterless constructor first, then replaces its Nothing parent with the one given.
  ''' </summary>
  Public Sub New(ByVal parent As Object)

    Me.New()

    _parent = parent

  End Sub
  ''' <summary>
  ''' Positional access through CollectionBase's List. An index outside 0 to Count - 1 throws
  ''' ArgumentOutOfRangeException.
  ''' </summary>
  Public Default ReadOnly Property Item(ByVal index As Integer) As EavesBeamSection
    Get
      Return List.Item(index)
    End Get
  End Property
  ''' <summary>
  ''' Linear search by reference using "=". When references repeat, the first match wins. If nothing
  ''' matches, the loop ends without a Return, so the Get gives Nothing.
  ''' </summary>
  Public Default ReadOnly Property Item(ByVal sectionReference As String) As EavesBeamSection
    Get
      For Each eavesBeamSection As EavesBeamSection In Me
        If eavesBeamSection.SectionReference = sectionReference Then
          Return eavesBeamSection
        End If
      Next
    End Get
  End Property
  ''' <summary>
  ''' The parent is set before the section is stored, so any section reached through the list knows
  ''' its collection. Returns the new item's index from List.Add.
  ''' </summary>
  Public Function Add(ByVal value As EavesBeamSection) As Integer

    value.Parent = Me

    Return List.Add(value)

  End Function

#End Region

#Region " Friend methods "

  ''' <summary>
  ''' Appends to whatever the collection already holds; it does not clear it first.
  ''' </summary>
  Friend Sub Import(ByVal sourceNodes As XmlNodeList)

    Dim node As XmlNode
    Dim eavesBeamSection As EavesBeamSection
    Dim tempNode As XmlNode

    ' Every node in the list becomes one new section, whatever its name. Its own child nodes are
    ' then parsed by EavesBeamSection.Import.
    For Each node In sourceNodes

      tempNode = node

      eavesBeamSection = New EavesBeamSection
      eavesBeamSection.Import(tempNode.ChildNodes)

      Add(eavesBeamSection)

      tempNode = Nothing

    Next

  End Sub
  ''' <summary>
  ''' When the collection is empty nothing is written, not even an empty EavesBeamSections element.
  ''' A file saved that way leaves the collection untouched on the next import.
  ''' </summary>
  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

    If Me.Count > 0 Then

      With xmlTextWriter

        .WriteStartElement("EavesBeamSections")

        Dim section As EavesBeamSection
        For Each section In Me
          ' Each section writes its own Section element inside the wrapper opened above.
          section.Export(xmlTextWriter)
        Next

        .WriteEndElement()

      End With

    End If

  End Sub

#End Region

End Class

''' <summary>
''' One eaves beam profile: a reference string and a set of Single dimensions in millimetres. Values
''' are read from and written to XML child elements named after each property.
''' </summary>
Public Class EavesBeamSection

#Region " Class member variables "

  ''' <summary>
  ''' Set by EavesBeamSections.Add to the owning collection.
  ''' </summary>
  Private _parent As Object

  Private _sectionReference As String
  ''' <summary>
  ''' Numeric fields start at 0 and stay 0 until Import or a setter changes them.
  ''' </summary>
  Private _sectionDepth_mm, _
          _thickness_mm, _
          _topFlangeWidth_mm, _
          _topFlangeLipHeight_mm, _
          _bottomFlangeWidth_mm, _
          _bottomFlangeLipHeight_mm, _
          _webHeight_mm, _
          _webCentre_mm, _
          _bottomOuterWebHeight_mm, _
          _arcRadiusOuter_mm, _
          _arcRadiusInner_mm, _
          _webIndent_mm, _
          _topOuterWebHeight_mm, _
          _webIndentHeight_mm As Single

#End Region

#Region " Public interface "

  Public Sub New()
    _parent = Nothing
  End Sub
  Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal value As Object)
      _parent = value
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
  Public Property Thickness_mm() As Single
    Get
      Return _thickness_mm
    End Get
    Set(ByVal value As Single)
      _thickness_mm = value
    End Set
  End Property
  Public Property TopFlangeWidth_mm() As Single
    Get
      Return _topFlangeWidth_mm
    End Get
    Set(ByVal value As Single)
      _topFlangeWidth_mm = value
    End Set
  End Property
  Public Property TopFlangeLipHeight_mm() As Single
    Get
      Return _topFlangeLipHeight_mm
    End Get
    Set(ByVal value As Single)
      _topFlangeLipHeight_mm = value
    End Set
  End Property
  Public Property BottomFlangeWidth_mm() As Single
    Get
      Return _bottomFlangeWidth_mm
    End Get
    Set(ByVal value As Single)
      _bottomFlangeWidth_mm = value
    End Set
  End Property
  Public Property BottomFlangeLipHeight_mm() As Single
    Get
      Return _bottomFlangeLipHeight_mm
    End Get
    Set(ByVal value As Single)
      _bottomFlangeLipHeight_mm = value
    End Set
  End Property
  Public Property WebHeight_mm() As Single
    Get
      Return _webHeight_mm
    End Get
    Set(ByVal value As Single)
      _webHeight_mm = value
    End Set
  End Property
  Public Property WebCentre_mm() As Single
    Get
      Return _webCentre_mm
    End Get
    Set(ByVal value As Single)
      _webCentre_mm = value
    End Set
  End Property
  Public Property BottomOuterWebHeight_mm() As Single
    Get
      Return _bottomOuterWebHeight_mm
    End Get
    Set(ByVal value As Single)
      _bottomOuterWebHeight_mm = value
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
  Public Property WebIndent_mm() As Single
    Get
      Return _webIndent_mm
    End Get
    Set(ByVal value As Single)
      _webIndent_mm = value
    End Set
  End Property
  Public Property TopOuterWebHeight_mm() As Single
    Get
      Return _topOuterWebHeight_mm
    End Get
    Set(ByVal value As Single)
      _topOuterWebHeight_mm = value
    End Set
  End Property
  Public Property WebIndentHeight_mm() As Single
    Get
      Return _webIndentHeight_mm
    End Get
    Set(ByVal value As Single)
      _webIndentHeight_mm = value
    End Set
  End Property

#End Region

#Region " Friend methods "

  ''' <summary>
  ''' Matches each child by element name, so the order of elements in the file does not matter. A
  ''' missing element leaves its field at its current value (0 for a new section). Names that match
  ''' no case, including text or comment nodes, are skipped. If a name appears twice, the later
  ''' value wins.
  ''' </summary>
  Friend Sub Import(ByVal sourceNodes As XmlNodeList)

    Dim node As XmlNode
    Dim tempNode As XmlNode
    Dim nodeName As String

    For Each node In sourceNodes

      tempNode = node

      nodeName = tempNode.Name
      Select Case nodeName
        Case "SectionReference"
          ' The text is taken as it stands, without trimming.
          _sectionReference = tempNode.InnerText
        Case "SectionDepth_mm"
          ' Numbers are read and written with the invariant culture (a decimal point, as
          ' xs:double has it), whatever the machine's culture. An empty or non-numeric element
          ' throws FormatException.
          _sectionDepth_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "Thickness_mm"
          _thickness_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "TopFlangeWidth_mm"
          _topFlangeWidth_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "TopFlangeLipHeight_mm"
          _topFlangeLipHeight_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "BottomFlangeWidth_mm"
          _bottomFlangeWidth_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "BottomFlangeLipHeight_mm"
          _bottomFlangeLipHeight_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "WebHeight_mm"
          _webHeight_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "WebCentre_mm"
          _webCentre_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "BottomOuterWebHeight_mm"
          _bottomOuterWebHeight_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "ArcRadiusOuter_mm"
          _arcRadiusOuter_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "ArcRadiusInner_mm"
          _arcRadiusInner_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "WebIndent_mm"
          _webIndent_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "TopOuterWebHeight_mm"
          _topOuterWebHeight_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
        Case "WebIndentHeight_mm"
          _webIndentHeight_mm = Single.Parse(tempNode.InnerText, System.Globalization.CultureInfo.InvariantCulture)
      End Select

      tempNode = Nothing

    Next

  End Sub
  ''' <summary>
  ''' Writes one Section element with a child for every field, in the same order as the cases in
  ''' Import, although Import does not depend on that order.
  ''' </summary>
  Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

    With xmlTextWriter

      .WriteStartElement("Section")

      .WriteElementString("SectionReference", _sectionReference)
      ' The invariant culture always writes a decimal point; 12.5 becomes "12.5" even on a machine
      ' that uses a comma. Import can therefore parse the file back on any machine.
      .WriteElementString("SectionDepth_mm", _sectionDepth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("Thickness_mm", _thickness_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("TopFlangeWidth_mm", _topFlangeWidth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("TopFlangeLipHeight_mm", _topFlangeLipHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("BottomFlangeWidth_mm", _bottomFlangeWidth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("BottomFlangeLipHeight_mm", _bottomFlangeLipHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("WebHeight_mm", _webHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("WebCentre_mm", _webCentre_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("BottomOuterWebHeight_mm", _bottomOuterWebHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("ArcRadiusOuter_mm", _arcRadiusOuter_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("ArcRadiusInner_mm", _arcRadiusInner_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("WebIndent_mm", _webIndent_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("TopOuterWebHeight_mm", _topOuterWebHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
      .WriteElementString("WebIndentHeight_mm", _webIndentHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))

      .WriteEndElement()

    End With

  End Sub

#End Region

End Class

#End Region

#Region " Multibeam Sections UI Adaptor "

''' <summary>
''' Shows only the number of multibeam sections in a MultibeamSections collection.
''' </summary>
<TypeConverter(GetType(MultibeamSectionsUISort))> _
Public Class MultibeamSectionsUIAdaptor
  Inherits DisplayNameObject

#Region " Class member variables "

  ''' <summary>
  ''' Set once by the constructor; Count dereferences it.
  ''' </summary>
  Private _multibeamSections As MultibeamSections

#End Region

#Region " Public interface "

  <DisplayName("Multibeam Count")> _
  Public ReadOnly Property Count() As Integer
    Get
      Return _multibeamSections.Count
    End Get
  End Property

#End Region

#Region " Class constructor "

  Public Sub New(ByVal multibeamSections As MultibeamSections)
    _multibeamSections = multibeamSections
  End Sub

#End Region

End Class

#End Region

#Region " Multibeam Sections Sorter "

''' <summary>
''' Gives MultibeamSectionsUIAdaptor its single property, Count, as the display order.
''' </summary>
Friend Class MultibeamSectionsUISort
  Inherits BaseSorter

#Region " Class constructor "

  Public Sub New()
    SortOrder = New String() {"Count"}

  End Sub


#End Region

End Class

#End Region

#Region " Sections "

''' <summary>
''' Process-wide catalogue reached through SharedInstance. The private constructor means no other
''' instance can be made outside this class.
''' </summary>
Public NotInheritable Class Sections

#Region " Class member variables "

  ''' <summary>
  ''' Created on first use of SharedInstance, then returned on every later call.
  ''' </summary>
  Private Shared _sharedInstance As Sections

  Private _universalBeamSections As UniversalBeamSections
  Private _universalColumnSections As UniversalColumnSections
  Private _multibeamSections As MultibeamSections
  ''' <summary>
  ''' Second view of the multibeam collection, ordered by SelfWeight_W_kgm. It is rebuilt whenever
  ''' the multibeam collection is replaced or imported.
  ''' </summary>
  Private _multibeamSectionsSortedByWeight As SortedCollectionBase
  Private _eavesBeamSections As EavesBeamSections
  Private _multichannelSections As MultichannelSections

  ''' <summary>
  ''' Loaded from the separate wind uplift document in Import and not written by Export.
  ''' </summary>
  Private _windUpliftModificationFactors As WindUpliftModificationFactors

#End Region

#Region " Public interface "

  ''' <summary>
  ''' The first call runs the private constructor, so the catalogue starts with empty collections
  ''' until Import fills them.
  ''' </summary>
  Public Shared ReadOnly Property SharedInstance() As Sections
    Get

      If _sharedInstance Is Nothing Then
        _sharedInstance = New Sections
      End If

      Return _sharedInstance

    End Get
  End Property
  Public Property UniversalBeamSections() As UniversalBeamSections
    Set(ByVal value As UniversalBeamSections)

      ' The collection's Parent is set to this catalogue before the collection is stored. The
      ' collection setters below follow the same pattern, except WindUpliftModificationFactors.
      value.Parent = Me

      _universalBeamSections = value

    End Set
    Get
      Return _universalBeamSections
    End Get
  End Property
  Public Property UniversalColumnSections() As UniversalColumnSections
    Set(ByVal value As UniversalColumnSections)

      value.Parent = Me

      _universalColumnSections = value

    End Set
    Get
      Return _universalColumnSections
    End Get
  End Property
  Public Property MultibeamSections() As MultibeamSections
    Set(ByVal value As MultibeamSections)

      value.Parent = Me

      _multibeamSections = value
      ' A new collection gets a new sorted view straight away, so MultibeamSectionsSortedByWeight
      ' does not go on showing the collection that was replaced.
      MultibeamSectionsSortedByWeight = New SortedCollectionBase(_multibeamSections)

    End Set
    Get
      Return _multibeamSections
    End Get
  End Property
  Public Property MultibeamSectionsSortedByWeight() As SortedCollectionBase
    Set(ByVal value As SortedCollectionBase)

      _multibeamSectionsSortedByWeight = value
      ' Whatever view is assigned is sorted here, ascending by SelfWeight_W_kgm, so callers never
      ' need to apply the sort themselves.
      _multibeamSectionsSortedByWeight.ApplySort("SelfWeight_W_kgm", ListSortDirection.Ascending)

    End Set
    Get
      Return _multibeamSectionsSortedByWeight
    End Get
  End Property
  Public Property EavesBeamSections() As EavesBeamSections
    Set(ByVal value As EavesBeamSections)

      value.Parent = Me

      _eavesBeamSections = value

    End Set
    Get
      Return _eavesBeamSections
    End Get
  End Property
  Public Property MultichannelSections() As MultichannelSections
    Set(ByVal value As MultichannelSections)

      value.Parent = Me

      _multichannelSections = value

    End Set
    Get
      Return _multichannelSections
    End Get
  End Property
  Public Property WindUpliftModificationFactors() As WindUpliftModificationFactors
    Get
      Return _windUpliftModificationFactors
    End Get
    Set(ByVal value As WindUpliftModificationFactors)
      ' Stored as given; unlike the collection setters, this one assigns no Parent.
      _windUpliftModificationFactors = value
    End Set
  End Property


#End Region

#Region " Private constructor "

  ''' <summary>
  ''' Goes through the property setters rather than the fields, so each collection gets its Parent
  ''' set and the multibeam weight view is built and sorted.
  ''' </summary>
  Private Sub New()

    Me.UniversalBeamSections = New UniversalBeamSections()
    Me.UniversalColumnSections = New UniversalColumnSections()
    Me.MultibeamSections = New MultibeamSections()
    Me.MultibeamSectionsSortedByWeight = New SortedCollectionBase(_multibeamSections)
    Me.EavesBeamSections = New EavesBeamSections()
    Me.MultichannelSections = New MultichannelSections()

    ' Assigned to the field directly, since this property's setter does nothing more.
    _windUpliftModificationFactors = New WindUpliftModificationFactors()

  End Sub

#End Region

#Region " Shared methods "

  ''' <summary>
  ''' Loads both files into the already-created collections. The sections file is read first, then
  ''' the wind uplift file; a path given as an empty string for a schema skips validation of that
  ''' file.
  ''' </summary>
  Public Sub Import(ByVal sectionsDocument As String, ByVal sectionsSchema As String, _
                    ByVal windUpliftLookUpDocument As String, ByVal windUpliftLookUpSchema As String)

    ' One XmlDocument serves both files. The second Load replaces the first file's content, so the
    ' sections are read out of it before the wind uplift file is loaded.
    Dim schemaDoc As New XmlDocument
    ' With no resolver, the document does not fetch external resources referenced by a file it
    ' loads by path.
    schemaDoc.XmlResolver = Nothing

    ' Length is converted to Boolean: a non-empty schema path is True and turns validation on,
    ' while 0 means the document is loaded as is.
    If sectionsSchema.Length Then

      Dim xmlReader As New XmlTextReader(sectionsDocument)
      Dim xmlValidatingReader As New XmlValidatingReader(xmlReader)
      Dim xmlSchema As New XmlTextReader(sectionsSchema)
      With xmlValidatingReader
        ' Nothing as the namespace makes the schema collection take the namespace from the
        ' schema's own targetNamespace.
        .Schemas.Add(Nothing, xmlSchema)
        .ValidationType = ValidationType.Schema
        ' The validating reader keeps its own resolver: without one it does not load even the
        ' schema given here, and reports every element as having no schema.
        AddHandler .ValidationEventHandler, AddressOf ImportValidationHandler

      End With
      Try
        ' Load reads through the validating reader. Because ImportValidationHandler throws on
        ' errors, an invalid file stops the Load, and Finally still closes both readers.
        schemaDoc.Load(xmlValidatingReader)
      Finally
        xmlValidatingReader.Close()
        xmlSchema.Close()
      End Try

    Else

      schemaDoc.Load(sectionsDocument)

    End If

    With schemaDoc

      Dim node As XmlNode
      Dim tempNode As XmlNode

      ' Only a top-level node named Sections is processed; the XML declaration and other top-level
      ' nodes fall through the Select Case.
      For Each node In .ChildNodes
        tempNode = node
        Select Case tempNode.Name

          Case "Sections"

            Dim multiChildNode As XmlNode
            Dim multiTempNode As XmlNode
            Dim multiChildNodeName As String

            For Each multiChildNode In tempNode.ChildNodes

              multiTempNode = multiChildNode

              multiChildNodeName = multiTempNode.Name
              ' Each recognised collection element passes its own children to that collection's
              ' Import. Element names not listed here are ignored.
              Select Case multiChildNodeName
                Case "UniversalBeamSections"
                  _universalBeamSections.Import(multiTempNode.ChildNodes)
                Case "UniversalColumnSections"
                  _universalColumnSections.Import(multiTempNode.ChildNodes)
                Case "MultibeamSections"
                  _multibeamSections.Import(multiTempNode.ChildNodes)
                  ' The sorted view is rebuilt after import so that it takes in the sections just
                  ' added and applies the weight sort to them.
                  Me.MultibeamSectionsSortedByWeight = New SortedCollectionBase(_multibeamSections)
                Case "EavesBeamSections"
                  _eavesBeamSections.Import(multiTempNode.ChildNodes)
                Case "MultichannelSections"
                  _multichannelSections.Import(multiTempNode.ChildNodes)
              End Select

              multiTempNode = Nothing

            Next

        End Select

        tempNode = Nothing

      Next

    End With

    ' Same validation path as the sections file, applied to the wind uplift document and its own
    ' schema.
    If windUpliftLookUpSchema.Length Then

      Dim xmlReader As New XmlTextReader(windUpliftLookUpDocument)
      Dim xmlValidatingReader As New XmlValidatingReader(xmlReader)
      Dim xmlSchema As New XmlTextReader(windUpliftLookUpSchema)
      With xmlValidatingReader
        .Schemas.Add(Nothing, xmlSchema)
        .ValidationType = ValidationType.Schema
        AddHandler .ValidationEventHandler, AddressOf ImportValidationHandler

      End With
      Try
        schemaDoc.Load(xmlValidatingReader)
      Finally
        xmlValidatingReader.Close()
        xmlSchema.Close()
      End Try

    Else

      schemaDoc.Load(windUpliftLookUpDocument)

    End If

    With schemaDoc

      Dim node As XmlNode
      Dim tempNode As XmlNode

      For Each node In .ChildNodes

        tempNode = node

        ' Only a top-level WindUpliftLookUp element is passed on; any other top-level node is
        ' ignored.
        If tempNode.Name = "WindUpliftLookUp" Then
          _windUpliftModificationFactors.Import(tempNode.ChildNodes)

        End If

        tempNode = Nothing

      Next

    End With

  End Sub
  ''' <summary>
  ''' Shared, so both validating readers in Import can attach the same handler.
  ''' </summary>
  Public Shared Sub ImportValidationHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)

    ' A message is written to the console. Because a handler is attached,
    ' XmlValidatingReader reports schema errors here instead of throwing, so an error is thrown
    ' from here to stop the load; warnings are only written.
    Console.WriteLine("***Validation error")
    Console.WriteLine("Severity:{0}", e.Severity)
    Console.WriteLine("Message:{0}", e.Message)
    If e.Severity = XmlSeverityType.Error Then
      Throw New XmlSchemaException(e.Message, e.Exception)
    End If

  End Sub

#End Region

#Region " Public methods "

  ''' <summary>
  ''' Writes the five section collections under a single Sections root at the given path; wind
  ''' uplift factors are not written.
  ''' </summary>
  Public Sub Export(ByVal sectionsDocument As String)

    ' The writer creates the file, or overwrites it if it already exists, and encodes the output
    ' as UTF-8.
    Dim xmlTextWriter As New XmlTextWriter(sectionsDocument, System.Text.Encoding.UTF8)

    With xmlTextWriter

      .Formatting = Formatting.Indented
      .WriteStartDocument()

      .WriteStartElement("Sections")

      ' The collections are written in the same order as the cases Import recognises. An empty
      ' eaves beam collection writes no element at all.
      _universalBeamSections.Export(xmlTextWriter)
      _universalColumnSections.Export(xmlTextWriter)
      _multibeamSections.Export(xmlTextWriter)
      _eavesBeamSections.Export(xmlTextWriter)
      _multichannelSections.Export(xmlTextWriter)

      ' WriteEndDocument closes every element still open, which includes the Sections root, so no
      ' separate WriteEndElement is needed.
      .WriteEndDocument()
      .Flush()
      .Close()

    End With

  End Sub
  ''' <summary>
  ''' Looks up a reference among the universal beams first and falls back to the universal columns
  ''' only when the beam lookup gives Nothing. If both hold the same reference, the beam is
  ''' returned; if neither holds it, the result is Nothing.
  ''' </summary>
  Public Function UniversalSection(ByVal sectionReference As String) As UniversalSection
    UniversalSection = _universalBeamSections(sectionReference)
    If UniversalSection Is Nothing Then
      UniversalSection = _universalColumnSections(sectionReference)
    End If
  End Function

#End Region

End Class

#End Region

#Region " Sections UI Adaptor "

''' <summary>
''' Read-only summary of the catalogue that shows one count per section collection.
''' </summary>
<TypeConverter(GetType(SectionsUISort))> _
Public Class SectionsUIAdaptor
  Inherits DisplayNameObject

#Region " Class member variables "

  ''' <summary>
  ''' Every count is read through this reference when requested, so it shows whatever the
  ''' collections hold at that moment.
  ''' </summary>
  Private _sections As Sections

#End Region

#Region " Public interface "

  <DisplayName("Universal Beam Count")> _
  Public ReadOnly Property UniversalBeamSectionCount() As Integer
    Get
      Return _sections.UniversalBeamSections.Count
    End Get
  End Property
  <DisplayName("Universal Column Count")> _
  Public ReadOnly Property UniversalColumnSectionCount() As Integer
    Get
      Return _sections.UniversalColumnSections.Count
    End Get
  End Property
  <DisplayName("Multibeam Count")> _
  Public ReadOnly Property MultibeamSectionCount() As Integer
    Get
      Return _sections.MultibeamSections.Count
    End Get
  End Property
  <DisplayName("EavesBeam Count")> _
  Public ReadOnly Property EavesBeamSectionCount() As Integer
    Get
      Return _sections.EavesBeamSections.Count
    End Get
  End Property
  <DisplayName("Multichannel Count")> _
  Public ReadOnly Property MultichannelSectionCount() As Integer
    Get
      Return _sections.MultichannelSections.Count
    End Get
  End Property

#End Region

#Region " Class constructor "

  Public Sub New(ByVal sections As Sections)
    _sections = sections
  End Sub

#End Region

End Class

#End Region

#Region " Sections Sorter "

''' <summary>
''' Fixes the display order of SectionsUIAdaptor's five count properties.
''' </summary>
Friend Class SectionsUISort
  Inherits BaseSorter

#Region " Class constructor "

  Public Sub New()
    ' The strings must match the adaptor's property names exactly; a name that matches nothing has
    ' no property to order.
    SortOrder = New String() {"UniversalBeamSectionCount", _
                              "UniversalColumnSectionCount", _
                              "MultibeamSectionCount", _
                              "EavesBeamSectionCount", _
                              "MultichannelSectionCount" _
                             }

  End Sub


#End Region

End Class

#End Region
