' Holds a project's canopy members and exposes them to a property display. CanopyUIAdaptor wraps
' one Canopy and republishes four of its values as read-only properties with display names, in the
' order that the attached CanopyUISort converter lists. CanopyList is a typed CollectionBase. Its
' Import builds one Canopy per XML element and appends it, and its Export asks each canopy in turn
' to write itself. Its six extent properties fold the per-canopy minima and maxima into a bounding
' box over the whole list.
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports System.Xml

<TypeConverter(GetType(CanopyUISort))> _
Public Class CanopyUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' The wrapped canopy. Every property reads through to it on each call, so later changes to the
    ''' canopy show without rebuilding the adaptor. A Nothing canopy makes each property throw when
    ''' it is read.
    ''' </summary>
    Private _canopy As Canopy

    Public Sub New(ByVal canopy As Canopy)
        _canopy = canopy
    End Sub

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return (_canopy.MemberId)
        End Get
    End Property

    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return (_canopy.SectionName)
        End Get
    End Property

    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return (_canopy.StartCoordinates_mm)
        End Get
    End Property

    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return (_canopy.EndCoordinates_mm)
        End Get
    End Property

End Class

Friend Class CanopyUISort
    Inherits BaseSorter
    Public Sub New()
        ' These strings are spelled exactly as the adaptor's property names, so renaming a
        ' property there needs the same change here.
        SortOrder = New String() { _
            "MemberId", _
            "SectionName", _
            "StartCoordinates_mm", _
            "EndCoordinates_mm" _
        }
    End Sub
End Class

Public Class CanopyList
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Starts at Double.MaxValue, so any canopy's value replaces it, and an empty list
            ' returns Double.MaxValue rather than zero. With canopies whose smallest X values are
            ' 500 and 200, the result is 200.
            Dim minVal As Double = Double.MaxValue
            Dim canopy As Canopy
            For Each canopy In Me
                minVal = Math.Min(minVal, canopy.MinimumXCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim minVal As Double = Double.MaxValue
            Dim canopy As Canopy
            For Each canopy In Me
                minVal = Math.Min(minVal, canopy.MinimumYCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim minVal As Double = Double.MaxValue
            Dim canopy As Canopy
            For Each canopy In Me
                minVal = Math.Min(minVal, canopy.MinimumZCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Mirror of the minimum: starts at Double.MinValue, which an empty list returns
            ' unchanged.
            Dim maxVal As Double = Double.MinValue
            Dim canopy As Canopy
            For Each canopy In Me
                maxVal = Math.Max(maxVal, canopy.MaximumXCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim maxVal As Double = Double.MinValue
            Dim canopy As Canopy
            For Each canopy In Me
                maxVal = Math.Max(maxVal, canopy.MaximumYCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim maxVal As Double = Double.MinValue
            Dim canopy As Canopy
            For Each canopy In Me
                maxVal = Math.Max(maxVal, canopy.MaximumZCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public Default ReadOnly Property Item(ByVal index As Integer) As Canopy
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
            ' CollectionBase list.
            Return (CType(List(index), Canopy))
        End Get
    End Property

    Public Function Add(ByVal value As Canopy) As Integer

        Return List.Add(value)

    End Function

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)

        ' Each call turns the attributes and child nodes of one XML element into exactly one new
        ' canopy, appended at the end.
        Dim canopy As New Canopy

        canopy.Import(sourceAttributes, sourceNodes)

        Add(canopy)

    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

        ' No enclosing element is written here. Each canopy writes its own element, in list order,
        ' as a sibling under whatever element the caller has open.
        With xmlTextWriter
            Dim canopy As Canopy
            For Each canopy In Me
                canopy.Export(xmlTextWriter)
            Next
        End With

    End Sub

End Class
