' Models eaves beams and their grouping, reads them from and writes them to XML, and offers a
' read-only view of one beam for display. EavesBeamList holds MemberBeamList items, and the
' EavesBeams collection of EavesBeam items has a MemberBeamList as its Parent. Parent links are
' set as each item is built during Import. Import runs top-down: each collection picks out child
' nodes by name, creates an item, sets its Parent, lets it read the node, then adds it. Export
' walks the same levels in the same order, and each level computes its bounding values by folding
' its items' Minimum and Maximum coordinates.
Imports System.Xml
Imports System.ComponentModel

''' <summary>
''' Represents one beam: scalar attributes, two end points, and owned objects for section size,
''' support members and anti-sag components.
''' </summary>
Public Class EavesBeam
    'Parent
    Private _parent As EavesBeams

    'Stored Part Atributes
    Private _memberId As String                 'Id
    Private _sheetingDimension_mm As Double     'SheetingDim
    Private _distanceAlongMember_mm As Double   'DistAlongMember

    'Stored Part Coordinates
    Private _startCoordinates_mm As Coordinates
    Private _endCoordinates_mm As Coordinates

    'Stored Section Size
    Private _sectionSize As SectionSize

    'Support members
    Private _supportMembers As SupportMembers

    'Anti sag components
    Private _antiSagComponents As AntiSagComponents

    '----------------------------------------------------------------------------------
    'Public Properties----------------------------------------------------------------
    '----------------------------------------------------------------------------------
    Public Property Parent() As EavesBeams
        Get
            ' EavesBeams.Import sets this before the beam reads its data; a beam created any other
            ' way has Nothing here until it is assigned.
            Return _parent
        End Get
        Set(ByVal Value As EavesBeams)
            _parent = Value
        End Set
    End Property

    Public Property MemberId() As String
        Get
            Return _memberId
        End Get
        Set(ByVal Value As String)
            _memberId = Value
        End Set
    End Property

    Public Property SheetingDimension_mm() As Double
        Get
            Return _sheetingDimension_mm
        End Get
        Set(ByVal Value As Double)
            _sheetingDimension_mm = Value
        End Set
    End Property

    Public Property DistanceAlongMember_mm() As Double
        Get
            Return _distanceAlongMember_mm
        End Get
        Set(ByVal Value As Double)
            _distanceAlongMember_mm = Value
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

    Public Property SectionSize() As SectionSize
        Get
            Return _sectionSize
        End Get
        Set(ByVal Value As SectionSize)
            _sectionSize = Value
        End Set
    End Property

    Public Property SupportMembers() As SupportMembers
        Get
            Return _supportMembers
        End Get
        Set(ByVal Value As SupportMembers)
            _supportMembers = Value
        End Set
    End Property
    Public Property AntiSagComponents() As AntiSagComponents
        Get
            Return _antiSagComponents
        End Get
        Set(ByVal Value As AntiSagComponents)
            _antiSagComponents = Value
        End Set
    End Property

    ''' <summary>
    ''' Every owned object is created here, so Import can read into them and Export can write them
    ''' without any earlier assignment.
    ''' </summary>
    Public Sub New()
        'Creates relevent memeber variables as required
        _startCoordinates_mm = New Coordinates
        _endCoordinates_mm = New Coordinates
        _sectionSize = New SectionSize
        _supportMembers = New SupportMembers
        ' Support members get a back-reference to this beam; the anti-sag collection has no Parent
        ' property and gets none.
        _supportMembers.Parent = Me
        _antiSagComponents = New AntiSagComponents
    End Sub


    '-----------------------------------------------------------------------
    'Friend Methods
    '-----------------------------------------------------------------------
    'Import
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        ' Unknown attribute names are ignored; CDbl throws on text it cannot read as a number,
        ' which ends Import with the earlier fields already set.
        For Each XmlAttributes As XmlAttribute In sourceAttributes
            With XmlAttributes
                Select Case .Name
                    Case "Id"
                        _memberId = .InnerText
                    Case "SheetingDim"
                        _sheetingDimension_mm = CDbl(.InnerText)
                    Case "DistAlongMember"
                        _distanceAlongMember_mm = CDbl(.InnerText)
                End Select
            End With
        Next
        For Each xmlNode As XmlNode In sourceNodes
            With xmlNode
                Select Case .Name
                    ' Children are handled in document order and matched by exact name; the
                    ' coordinate and section objects read in place, while each AntiSagComponents
                    ' child adds one component to the collection.
                    Case "StartCoords"
                        _startCoordinates_mm.Import(.Attributes)
                    Case "EndCoords"
                        _endCoordinates_mm.Import(.Attributes)
                    Case "SectionSize"
                        _sectionSize.Import(.Attributes)
                    Case "SupportMemberId"
                        ' Only the element's text is passed, not its attributes, with one call for
                        ' each SupportMemberId child.
                        _supportMembers.Import(.InnerText)
                    Case "AntiSagComponents"
                        _antiSagComponents.Import(.Attributes)
                End Select
            End With
        Next
    End Sub


    '-----------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        'Eaves beam members
        With xmlTextWriter
            ' Each beam is written as an element named EavesBeams, which is the name
            ' EavesBeams.Import looks for when it builds each beam, so every beam becomes its own
            ' element and reads back as one beam.
            .WriteStartElement("EavesBeams")
            .WriteAttributeString("Id", _memberId)
            ' Doubles are written with the current culture's ToString, which matches the
            ' culture-dependent CDbl in Import on the same machine.
            .WriteAttributeString("SheetingDim", _sheetingDimension_mm.ToString())
            .WriteAttributeString("DistAlongMember", _distanceAlongMember_mm.ToString())
            .WriteStartElement("StartCoords")
            _startCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            .WriteStartElement("EndCoords")
            _endCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            ' Section size, support members and anti-sag components each write their own elements
            ' inside the beam's element, in this order, before the beam's element is closed.
            _sectionSize.Export(xmlTextWriter)
            _supportMembers.Export(xmlTextWriter)
            _antiSagComponents.Export(xmlTextWriter)
            .WriteEndElement()
        End With
    End Sub


    '----------------------------------------------------------------------------------
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Start X 1200 and end X 300 give 300 here and 1200 from MaximumXCoordinate_mm; the
            ' collections above fold these per-beam values into their own bounds.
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
End Class

'Collection Class
Public Class EavesBeamList
    Inherits CollectionBase

    'Member List
    Private _parent As PortalTransfer
    ''' <summary>
    ''' A single record shared by the whole list rather than one per item.
    ''' </summary>
    Private _changeControl As ChangeControl

    '----------------------------------------------------------------------------------
    'Public Properties----------------------------------------------------------------
    '----------------------------------------------------------------------------------
    'Instantiates members
    Public Property Parent() As PortalTransfer
        Get
            Return _parent
        End Get
        Set(ByVal Value As PortalTransfer)
            _parent = Value
        End Set
    End Property
    Public Property ChangeControl() As ChangeControl
        Get
            Return _changeControl
        End Get
        Set(ByVal Value As ChangeControl)
            _changeControl = Value
        End Set
    End Property

    ''' <summary>
    ''' The record exists from construction, so Export can write it and Import can fill it even when
    ''' no ChangeControl child is present.
    ''' </summary>
    Public Sub New()
        _changeControl = New ChangeControl
    End Sub

    '----------------------------------------------------------------------------------
    'Import-------------------------------------------------------------------------
    '----------------------------------------------------------------------------------
    Friend Sub Import(ByVal parent As PortalTransfer, ByVal sourceNodes As XmlNodeList)
        ' The parent is taken from the caller on every Import and replaces any earlier one; items
        ' already in the list are kept, so a second Import adds to them.
        _parent = parent
        For Each xmlNode As XmlNode In sourceNodes
            With xmlNode
                Select Case .Name
                    Case "ChangeControl"
                        ' A second ChangeControl child reads into the same object and overwrites
                        ' what the first one set.
                        _changeControl.Import(.Attributes)
                    Case "MemberBeamList"
                        ' Each MemberBeamList child becomes a new item whose Parent is set before
                        ' it reads its attributes and children, so the link is already in place
                        ' while it imports.
                        Dim m As New MemberBeamList
                        m.Parent = Me
                        m.Import(.Attributes, .ChildNodes)
                        Add(m)
                End Select
            End With
        Next
    End Sub

    '-----------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        ' An empty list writes nothing at all, not even its ChangeControl, so the EavesBeamList
        ' element is absent from the output rather than present and empty.
        If Count > 0 Then
            'Eaves beam members
            With xmlTextWriter
                .WriteStartElement("EavesBeamList")
                ' The ChangeControl element is written first inside EavesBeamList, ahead of the
                ' items.
                _changeControl.Export(xmlTextWriter)
                For Each memberBeamList As MemberBeamList In Me
                    memberBeamList.Export(xmlTextWriter)
                Next
                .WriteEndElement()
            End With
        End If
    End Sub

    'Coordinate properties calculated from constituent members
    '--------------------------------------------------------------------
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Starting from Double.MaxValue means the first item always replaces it; with no items
            ' the property returns Double.MaxValue itself. For items whose minimum X values are
            ' 250 and 100, the result is 100.
            Dim result As Double = Double.MaxValue
            For Each m As MemberBeamList In Me
                result = Math.Min(result, m.MinimumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MaxValue
            For Each m As MemberBeamList In Me
                result = Math.Min(result, m.MinimumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MaxValue
            For Each m As MemberBeamList In Me
                result = Math.Min(result, m.MinimumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Starting from Double.MinValue means any item's maximum replaces it, and an empty
            ' list returns Double.MinValue; for item maxima of 800 and 1500, the result is 1500.
            Dim result As Double = Double.MinValue
            For Each m As MemberBeamList In Me
                result = Math.Max(result, m.MaximumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each m As MemberBeamList In Me
                result = Math.Max(result, m.MaximumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each m As MemberBeamList In Me
                result = Math.Max(result, m.MaximumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    '----------------------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal index As Integer) As MemberBeamList
        Get
            ' Throws InvalidCastException if something other than a MemberBeamList was placed in
            ' the underlying list.
            Return CType(List.Item(index), MemberBeamList)
        End Get
    End Property

    Public Overloads Function Add(ByVal value As MemberBeamList) As Integer
        ' This overload accepts only MemberBeamList, which keeps the indexer's cast valid for
        ' items added through it.
        Return (List.Add(value))
    End Function
End Class

''' <summary>
''' Holds the beams that share one MemberBeamList parent and builds them from child nodes; its
''' Parent is not assigned by its own Import.
''' </summary>
Public Class EavesBeams
    Inherits CollectionBase
    'Parent
    Private _parent As MemberBeamList

    '----------------------------------------------------------------------------------
    'Public Properties----------------------------------------------------------------
    '----------------------------------------------------------------------------------
    'Instantiates members
    Public Property Parent() As MemberBeamList
        Get
            Return _parent
        End Get
        Set(ByVal Value As MemberBeamList)
            _parent = Value
        End Set
    End Property

    '-----------------------------------------------------------------------
    'Friend Methods
    '-----------------------------------------------------------------------
    'Import
    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        For Each xmlNode As XmlNode In sourceNodes
            With xmlNode
                Select Case .Name
                    ' Only children named EavesBeams become beams and other siblings are skipped,
                    ' so the caller can pass the parent element's whole child list.
                    Case "EavesBeams"
                        Dim m As New EavesBeam
                        ' Parent is assigned before the beam reads its data, as in the other
                        ' collections in this document.
                        m.Parent = Me
                        m.Import(.Attributes, .ChildNodes)
                        Add(m)
                End Select
            End With
        Next
    End Sub

    '-----------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        'Eaves beam members
        With xmlTextWriter
            ' Beams are written in the order they were added, which for imported data is their
            ' document order.
            For Each eavesBeam As EavesBeam In Me
                eavesBeam.Export(xmlTextWriter)
            Next
        End With
    End Sub

    'Coordinate properties calculated from constituent members
    '-----------------------------------------------------------------------
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Uses the same fold as EavesBeamList, one level down: a collection with no beams
            ' returns Double.MaxValue here, and the Maximum properties return Double.MinValue.
            Dim result As Double = Double.MaxValue
            For Each m As EavesBeam In Me
                result = Math.Min(result, m.MinimumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MaxValue
            For Each m As EavesBeam In Me
                result = Math.Min(result, m.MinimumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MaxValue
            For Each m As EavesBeam In Me
                result = Math.Min(result, m.MinimumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each m As EavesBeam In Me
                result = Math.Max(result, m.MaximumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each m As EavesBeam In Me
                result = Math.Max(result, m.MaximumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each m As EavesBeam In Me
                result = Math.Max(result, m.MaximumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    '----------------------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal index As Integer) As EavesBeam
        Get
            Return CType(List.Item(index), EavesBeam)
        End Get
    End Property

    Public Overloads Function Add(ByVal value As EavesBeam) As Integer
        Return (List.Add(value))
    End Function
End Class

''' <summary>
''' Read-only display wrapper that holds a reference to the beam, not a copy, so every getter reads
''' the beam's current values; the type converter named here orders the properties through
''' EavesBeamUISort.
''' </summary>
<TypeConverter(GetType(EavesBeamUISort))> _
  Public Class EavesBeamUIAdaptor
    Inherits DisplayNameObject
    Private _eavesBeam As EavesBeam

    Public Sub New(ByVal eavesBeam As EavesBeam)
        _eavesBeam = eavesBeam
    End Sub

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return _eavesBeam.MemberId
        End Get
    End Property
    <DisplayName("Sheeting Dimension (mm)")> _
    Public ReadOnly Property SheetingDimension_mm() As Double
        Get
            Return _eavesBeam.SheetingDimension_mm
        End Get
    End Property
    <DisplayName("Distance Along Member (mm)")> _
    Public ReadOnly Property DistanceAlongMember_mm() As Double
        Get
            Return _eavesBeam.DistanceAlongMember_mm
        End Get
    End Property
    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return _eavesBeam.StartCoordinates_mm
        End Get
    End Property
    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return _eavesBeam.EndCoordinates_mm
        End Get
    End Property
    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            ' Section fields are read through the beam's SectionSize object, which the beam's
            ' constructor creates.
            Return _eavesBeam.SectionSize.SectionName
        End Get
    End Property
    <DisplayName("Manufacturer")> _
    Public ReadOnly Property Manufacturer() As String
        Get
            Return _eavesBeam.SectionSize.Manufacturer
        End Get
    End Property
    <DisplayName("Range Name")> _
    Public ReadOnly Property RangeName() As String
        Get
            Return _eavesBeam.SectionSize.RangeName
        End Get
    End Property
    <DisplayName("Flange Slope")> _
    Public ReadOnly Property FlangeSlope() As Short
        Get
            Return _eavesBeam.SectionSize.Slope
        End Get
    End Property


End Class
Friend Class EavesBeamUISort
    Inherits BaseSorter

    Sub New()
        ' These names match the adaptor's property names as written in code; FlangeSlope is not
        ' among them.
        SortOrder = New String() {
            "MemberId", "SheetingDimension_mm", "DistanceAlongMember_mm", "StartCoordinates_mm", "EndCoordinates_mm", "SectionName", "Manufacturer", "RangeName"}
    End Sub

End Class
