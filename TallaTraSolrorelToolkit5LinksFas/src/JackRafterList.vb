' Holds JackRafter objects in a typed CollectionBase list. Import builds each one from XML, and
' Export writes them all back in list order. The six extent properties fold each member's own
' minimum or maximum X, Y or Z into one bounding value for the whole list.
Imports System.Xml

Public Class JackRafterList
	Inherits CollectionBase


    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Starts at Double.MaxValue so that the first member always lowers it. An empty list
            ' returns Double.MaxValue itself, so callers should check Count before using the
            ' result. The Y and Z minimums follow the same pattern.
            Dim coordinate As Double = Double.MaxValue
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                coordinate = Math.Min(coordinate, jackRafter.MinimumXCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MaxValue
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                coordinate = Math.Min(coordinate, jackRafter.MinimumYCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MaxValue
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                coordinate = Math.Min(coordinate, jackRafter.MinimumZCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Maximums start at Double.MinValue. With members whose maximum X values are 1200 and
            ' 4800, the result is 4800. An empty list returns Double.MinValue.
            Dim coordinate As Double = Double.MinValue
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                coordinate = Math.Max(coordinate, jackRafter.MaximumXCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MinValue
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                coordinate = Math.Max(coordinate, jackRafter.MaximumYCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MinValue
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                coordinate = Math.Max(coordinate, jackRafter.MaximumZCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As JackRafter
        Get
            ' Casts the stored object back to JackRafter. An index outside 0 to Count - 1 makes
            ' the underlying list throw.
            Return CType(List(index), JackRafter)
        End Get
    End Property
    Public Function Add(ByVal value As JackRafter) As Integer
        Return (List.Add(value))
    End Function
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        ' Each call creates exactly one new JackRafter, lets it read its own attributes and child
        ' nodes, and appends it. The caller therefore invokes this once per source element.
        Dim jackRafter As New JackRafter
        jackRafter.Import(sourceAttributes, sourceNodes)
        Add(jackRafter)
    End Sub
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            Dim jackRafter As JackRafter
            For Each jackRafter In Me
                jackRafter.Export(xmlTextWriter)
            Next
        End With
    End Sub
End Class
