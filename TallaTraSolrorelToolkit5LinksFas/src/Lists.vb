Imports System.ComponentModel
Imports System.Xml
Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects

#Region "MemberRailList Collections"
#Region "RailList Collection"
''' <summary>
''' List of objects for handling multiple MemberRailList objects
''' </summary>
Public Class RailList
    Inherits CollectionBase

    Private _parent As PortalTransfer
    Private _changeControl As New ChangeControl

#Region "Properties"
    ''' <summary>
    ''' Parent object
    ''' </summary>
    Public Property Parent() As PortalTransfer
        Get
            Return _parent
        End Get
        Set(ByVal value As PortalTransfer)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' Change Control object
    ''' </summary>
    Public Property ChangeControl() As ChangeControl
        Get
            Return _changeControl
        End Get
        Set(ByVal value As ChangeControl)
            _changeControl = value
        End Set
    End Property

#End Region
#Region "Import/Export"
    ''' <summary>
    ''' Imports a list of MemberRailList objects from an XMLNodeList object
    ''' </summary>
    ''' <param name="parent">Parent PortalTransfer object</param>
    ''' <param name="sourceNodes">XmlNodeList object containing a list of nodes</param>
    Friend Sub Import(ByVal parent As PortalTransfer, ByVal sourceNodes As XmlNodeList)
        ' Stores the parent even when sourceNodes is empty, so the list is linked to its
        ' PortalTransfer once Import has run.
        _parent = parent
        ' Nodes with any other name are skipped. Existing entries are not cleared, so
        ' importing twice appends a second set of member lists.
        For Each sourceNode As XmlNode In sourceNodes
            With sourceNode
                Select Case .Name
                    Case "ChangeControl"
                        ' Loads the attributes into the existing ChangeControl object instead
                        ' of replacing it, so any reference already held to it stays current.
                        Me._changeControl.Import(.Attributes)
                    Case "MemberRailList"
                        Dim MemberList As New MemberRailList
                        ' Parent is assigned before Import, so it is already set while the
                        ' child reads its attributes and child nodes.
                        MemberList.Parent = Me
                        MemberList.Import(.Attributes, .ChildNodes)
                        Me.Add(MemberList)
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Exports the collection to an XmlTextWriter object
    ''' </summary>
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        ' An empty list writes nothing at all, not even the ChangeControl block, so the output
        ' then has no RailList element.
        If Me.Count > 0 Then
            With xmlTextWriter
                .WriteStartElement("RailList")
                ' Add ChangeControl block
                _changeControl.Export(xmlTextWriter)

                For Each MemberList As MemberRailList In Me
                    MemberList.Export(xmlTextWriter)
                Next
                .WriteEndElement()
            End With
        End If
    End Sub

#End Region
#Region "Region sizes"
    ''' <summary>
    ''' Minimum X coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Starts at Double.MaxValue so the first list always lowers it. For example, lists
            ' with minimum X of 120 and 40 give 40. An empty collection returns
            ' Double.MaxValue, so check Count first.
            Dim result As Double = Double.MaxValue
            For Each Rail As MemberRailList In Me
                result = Math.Min(result, Rail.MinimumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Minimum Y coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            ' Same pattern as X. Returns Double.MaxValue when the collection is empty.
            Dim result As Double = Double.MaxValue
            For Each Rail As MemberRailList In Me
                result = Math.Min(result, Rail.MinimumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Minimum Z coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            ' Same pattern as X. Returns Double.MaxValue when the collection is empty.
            Dim result As Double = Double.MaxValue
            For Each Rail As MemberRailList In Me
                result = Math.Min(result, Rail.MinimumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maximum X coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Starts at Double.MinValue, so an empty collection returns it. Minimum then
            ' exceeds maximum, which marks the extents as undefined rather than a real box.
            Dim result As Double = Double.MinValue
            For Each Rail As MemberRailList In Me
                result = Math.Max(result, Rail.MaximumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maximum Y coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            ' Same pattern as X. Returns Double.MinValue when the collection is empty.
            Dim result As Double = Double.MinValue
            For Each Rail As MemberRailList In Me
                result = Math.Max(result, Rail.MaximumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maximum Z coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            ' Same pattern as X. Returns Double.MinValue when the collection is empty.
            Dim result As Double = Double.MinValue
            For Each Rail As MemberRailList In Me
                result = Math.Max(result, Rail.MaximumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Access to a member via index
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As MemberRailList
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
            ' underlying CollectionBase list.
            Return CType(Me.List(index), MemberRailList)
        End Get
    End Property

    ''' <summary>
    ''' Access to a member via a key
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal parentMemberId As String) As MemberRailList
        Get

            ' Linear search in insertion order. The first match is returned, so later entries
            ' with a duplicate ParentMemberId cannot be reached by key.
            For Each Rail As MemberRailList In Me
                If Rail.ParentMemberId = parentMemberId Then
                    Return Rail
                End If
            Next

            ' Returns Nothing rather than throwing when no entry matches, so callers must test
            ' the result.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Adds a MemberRailList object into the collection
    ''' </summary>
    Public Function Add(ByVal value As MemberRailList) As Integer
        ' Returns the zero-based position at which the item was stored.
        Return MyBase.List.Add(value)
    End Function

End Class

#End Region
#Region "Rails Collection"
''' <summary>
''' List of objects for handling multiple Rail objects
''' </summary>
Public Class Rails
    Inherits CollectionBase

    Private _parent As MemberRailList

#Region "Properties"
    Public Property Parent() As MemberRailList
        Get
            Return _parent
        End Get
        Set(ByVal value As MemberRailList)
            _parent = value
        End Set
    End Property

#End Region
#Region "Import/Export"
    ''' <summary>
    ''' Imports a list of Rail objects from an XMLNodeList object
    ''' </summary>
    ''' <param name="sourceNodes">XmlNodeList object containing a list of nodes</param>
    Friend Sub Import(ByVal sourceNodes As XmlNodeList)

        ' Cycle through the source nodes
        For Each sourceNode As XmlNode In sourceNodes

            With sourceNode

                Select Case .Name
                    ' Each individual rail element is named "Rails". Nodes with any other name
                    ' are ignored, and existing rails are kept.
                    Case "Rails"
                        ' Create a new object if one is found
                        Dim newObject As New Rail
                        ' Parent is set before Import, so it is available while the rail reads
                        ' its own nodes.
                        newObject.Parent = Me
                        newObject.Import(.Attributes, .ChildNodes)
                        Me.Add(newObject)

                End Select

            End With

        Next

    End Sub

    ''' <summary>
    ''' Exports the collection to an XmlTextWriter object
    ''' </summary>
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        ' Writes no wrapper element of its own, and nothing for an empty collection. The
        ' enclosing element comes from the caller.
        With xmlTextWriter
            For Each Member As Rail In Me
                Member.Export(xmlTextWriter)
            Next
        End With
    End Sub
#End Region
#Region "Region sizes"
    ''' <summary>
    ''' Minimum X coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Returns Double.MaxValue when the collection has no rails.
            Dim result As Double = Double.MaxValue
            For Each Rails As Rail In Me
                result = Math.Min(result, Rails.MinimumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Minimum Y coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MaxValue
            For Each Rails As Rail In Me
                result = Math.Min(result, Rails.MinimumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Minimum Z coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MaxValue
            For Each Rails As Rail In Me
                result = Math.Min(result, Rails.MinimumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maximum X coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Returns Double.MinValue when the collection has no rails. Minimum then exceeds
            ' maximum.
            Dim result As Double = Double.MinValue
            For Each Rails As Rail In Me
                result = Math.Max(result, Rails.MaximumXCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maximum Y coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each Rails As Rail In Me
                result = Math.Max(result, Rails.MaximumYCoordinate_mm)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Maximum Z coordinate for the entire collection
    ''' </summary>
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim result As Double = Double.MinValue
            For Each Rails As Rail In Me
                result = Math.Max(result, Rails.MaximumZCoordinate_mm)
            Next
            Return result
        End Get
    End Property

#End Region
#Region "Collection Wrapper"
    ''' <summary>
    ''' Access to a member via index
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Rail
        Get
            Return CType(Me.List(index), Rail)
        End Get
    End Property

    ''' <summary>
    ''' Adds a Rail object into the collection
    ''' </summary>
    Public Function Add(ByVal value As Rail) As Integer
        Return MyBase.List.Add(value)
    End Function

#End Region
End Class

#End Region
#End Region
#Region "Rail UI Adaptor"
''' <summary>
''' Adaptor to enhance a Rail object for UI purposes
''' </summary>
<TypeConverter(GetType(RailUISort))> _
Public Class RailUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' Holds a reference to the rail, not a copy, so every property reads the rail's current
    ''' values.
    ''' </summary>
    Private _rail As Rail

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal rail As Rail)
        _rail = rail
    End Sub

    ''' <summary>
    ''' Member ID
    ''' </summary>
    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return _rail.MemberId
        End Get
    End Property

    ''' <summary>
    ''' Sheeting Dimension (mm)
    ''' </summary>
    <DisplayName("Sheeting Dimension (mm)")> _
    Public ReadOnly Property SheetingDimension_mm() As Double
        Get
            Return _rail.SheetingDimension_mm
        End Get
    End Property

    ''' <summary>
    ''' Distance along member (mm)
    ''' </summary>
    <DisplayName("Distance Along Member (mm)")> _
    Public ReadOnly Property DistanceAlongMember_mm() As Double
        Get
            Return _rail.DistanceAlongMember_mm
        End Get
    End Property

    ''' <summary>
    ''' Start Coordinates (mm)
    ''' </summary>
    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return _rail.StartCoordinates_mm
        End Get
    End Property

    ''' <summary>
    ''' End Coordinates (mm)
    ''' </summary>
    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return _rail.EndCoordinates_mm
        End Get
    End Property

    ''' <summary>
    ''' Section name
    ''' </summary>
    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            ' Requires SectionSize to be set. If it is Nothing, this property and Manufacturer
            ' and RangeName throw NullReferenceException.
            Return _rail.SectionSize.SectionName
        End Get
    End Property

    ''' <summary>
    ''' Section manufacturer
    ''' </summary>
    <DisplayName("Manufacturer")> _
    Public ReadOnly Property Manufacturer() As String
        Get
            Return _rail.SectionSize.Manufacturer
        End Get
    End Property

    ''' <summary>
    ''' Section range (series)
    ''' </summary>
    <DisplayName("Range Name")> _
    Public ReadOnly Property RangeName() As String
        Get
            Return _rail.SectionSize.RangeName
        End Get
    End Property
End Class
#End Region
#Region "Rail UI Sort"
''' <summary>
''' Sorting parameters for sorting RailUIAdaptor objects
''' </summary>
Friend Class RailUISort
    Inherits BaseSorter
    Public Sub New()
        ' Each entry equals a RailUIAdaptor property name, listed in declaration order.
        ' Renaming a property leaves its entry here unmatched until it is updated.
        Me.SortOrder = New String() {"MemberId", "SheetingDimension_mm", "DistanceAlongMember_mm" _
                                     , "StartCoordinates_mm", "EndCoordinates_mm" _
                                     , "SectionName", "Manufacturer", "RangeName"}
    End Sub
End Class
#End Region
