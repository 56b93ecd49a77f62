' Holds a project's column members and exposes them to a property display. ColumnUIAdaptor wraps
' one Column and republishes its seven values as read-only properties, in the order listed by the
' attached ColumnUISort converter. ColumnList is a typed CollectionBase that adds lookup by member
' ID and by start point. It builds one Column per imported XML element and writes every column in
' list order. It also folds the per-column extents into a bounding box and derives the next
' numeric member ID.
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports System.Xml

<TypeConverter(GetType(ColumnUISort))> _
Public Class ColumnUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' The wrapped column, read live on every property access, so edits to it show at once. A
    ''' Nothing column makes each property throw.
    ''' </summary>
    Private _column As Column

    Public Sub New(ByVal column As Column)
        _column = column
    End Sub

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return (_column.MemberId)
        End Get
    End Property

    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return (_column.SectionName)
        End Get
    End Property

    <DisplayName("Column Orientation (Degrees)")> _
    Public ReadOnly Property ColumnOrientation_Degrees() As Short
        Get
            Return (_column.ColumnOrientation_Degrees)
        End Get
    End Property

    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return (_column.StartCoordinates_mm)
        End Get
    End Property

    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return (_column.EndCoordinates_mm)
        End Get
    End Property

    <DisplayName("Split Level (mm)")> _
    Public ReadOnly Property SplitLevel_mm() As Double
        Get
            Return (_column.SplitLevel_mm)
        End Get
    End Property

    <DisplayName("Split Side")> _
    Public ReadOnly Property SplitSide() As Column.SplitSideTypes
        Get
            Return (_column.SplitSide)
        End Get
    End Property

End Class

Friend Class ColumnUISort
    Inherits BaseSorter
    Public Sub New()
        ' Spelled exactly as the adaptor's property names, so a renamed property needs the same
        ' change here.
        SortOrder = New String() { _
            "MemberId", _
            "SectionName", _
            "ColumnOrientation_Degrees", _
            "StartCoordinates_mm", _
            "EndCoordinates_mm", _
            "SplitLevel_mm", _
            "SplitSide" _
        }
    End Sub
End Class

Public Class ColumnList
    Inherits CollectionBase


    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' An empty list returns Double.MaxValue rather than zero. Take columns spanning x 0 to
            ' 6000 and x 6000 to 12000: the minimum is 0, and the matching maximum below gives
            ' 12000.
            Dim minVal As Double = Double.MaxValue
            Dim column As Column
            For Each column In Me
                minVal = Math.Min(minVal, column.MinimumXCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim minVal As Double = Double.MaxValue
            Dim column As Column
            For Each column In Me
                minVal = Math.Min(minVal, column.MinimumYCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim minVal As Double = Double.MaxValue
            Dim column As Column
            For Each column In Me
                minVal = Math.Min(minVal, column.MinimumZCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Mirror of the minimum: starts at Double.MinValue, which an empty list returns
            ' unchanged.
            Dim maxVal As Double = Double.MinValue
            Dim column As Column
            For Each column In Me
                maxVal = Math.Max(maxVal, column.MaximumXCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim maxVal As Double = Double.MinValue
            Dim column As Column
            For Each column In Me
                maxVal = Math.Max(maxVal, column.MaximumYCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim maxVal As Double = Double.MinValue
            Dim column As Column
            For Each column In Me
                maxVal = Math.Max(maxVal, column.MaximumZCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public Default ReadOnly Property Item(ByVal index As Integer) As Column
        Get
            Return (CType(List(index), Column))
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first column whose ID equals memberId. A column whose ID
    ''' repeats an earlier one is never returned, and no match gives Nothing.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal memberId As String) As Column
        Get

            Dim column As Column
            For Each column In Me
                If (column.MemberId = memberId) Then Return (column)
            Next

            Return (Nothing)

        End Get
    End Property

    ''' <summary>
    ''' Matches only the start point's x and y, using exact Double equality, so 6000 does not match
    ''' 6000.0001, and the end point and z are ignored. The first match wins, and no match gives
    ''' Nothing.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal x As Double, ByVal y As Double) As Column
        Get

            Dim column As Column
            For Each column In Me
                If (column.StartCoordinates_mm.x = x AndAlso column.StartCoordinates_mm.y = y) Then Return (column)
            Next

            Return (Nothing)

        End Get
    End Property

    Public Function Add(ByVal value As Column) As Integer

        Return List.Add(value)

    End Function

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)

        ' Each call appends exactly one new column, built from one element's attributes and child
        ' nodes.
        Dim column As New Column

        column.Import(sourceAttributes, sourceNodes)

        Add(column)

    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

        With xmlTextWriter
            Dim column As Column
            ' No enclosing element is written here. Each column's own element follows the previous
            ' one under whatever element the caller has open.
            For Each column In Me
                column.Export(xmlTextWriter)
            Next
        End With

    End Sub

    Public ReadOnly Property NextUniqueID() As String
        Get
            ' Every MemberId must be text that CInt can convert, or reading this property throws.
            ' The result is one above the largest ID, not the first gap: IDs 3 and 7 give 8, and
            ' an empty list gives 1.
            Dim maxID As Integer = 0
            Dim column As Column
            For Each column In Me
                With column
                    If CInt(.MemberId) > maxID Then maxID = CInt(.MemberId)
                End With
            Next
            Return (CStr(maxID + 1))
        End Get
    End Property

End Class
