' Holds the Purlin objects of one MemberPurlinList and moves them to and from XML. Import builds a
' Purlin from each child element named Purlins, and Export writes each one back in list order. The
' extent properties fold each purlin's own bounds into overall minimum and maximum coordinates for
' the group.
Imports System.Xml

Public Class Purlins
    Inherits CollectionBase

    Private _parent As MemberPurlinList
    Public Property Parent() As MemberPurlinList
        Get
            Return _parent
        End Get
        Set(ByVal value As MemberPurlinList)
            _parent = value
        End Set
    End Property

    Friend Sub Import(ByVal parent As MemberPurlinList, ByVal sourceNodes As XmlNodeList)
        For Each sourceNode As XmlNode In sourceNodes
            With sourceNode
                Select Case .Name
                    ' Child elements with other names are ignored; each match becomes a new
                    ' Purlin, linked back to this collection before it is appended.
                    Case "Purlins"
                        Dim newPurlin As New Purlin
                        newPurlin.Parent = Me
                        newPurlin.Import(Me, .Attributes, .ChildNodes)
                        Me.Add(newPurlin)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        ' Writes no wrapping element of its own, so the purlin elements go directly inside
        ' whatever element the caller has open.
        With xmlTextWriter
            For Each currentPurlin As Purlin In Me
                currentPurlin.Export(xmlTextWriter)
            Next
        End With
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Double.MaxValue is both the starting point and the value returned for an empty
            ' collection; purlin minima of 4500 and 300 give 300.
            Dim minimum As Double = Double.MaxValue
            For Each Me_purlin As Purlin In Me
                minimum = Math.Min(minimum, Me_purlin.MinimumXCoordinate_mm())
            Next
            Return minimum
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim minimum As Double = Double.MaxValue
            For Each Me_purlin As Purlin In Me
                minimum = Math.Min(minimum, Me_purlin.MinimumYCoordinate_mm())
            Next
            Return minimum
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim minimum As Double = Double.MaxValue
            For Each Me_purlin As Purlin In Me
                minimum = Math.Min(minimum, Me_purlin.MinimumZCoordinate_mm())
            Next
            Return minimum
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Starts at Double.MinValue, which is what an empty collection returns.
            Dim maximum As Double = Double.MinValue
            For Each Me_purlin As Purlin In Me
                maximum = Math.Max(maximum, Me_purlin.MaximumXCoordinate_mm())
            Next
            Return maximum
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim maximum As Double = Double.MinValue
            For Each Me_purlin As Purlin In Me
                maximum = Math.Max(maximum, Me_purlin.MaximumYCoordinate_mm())
            Next
            Return maximum
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim maximum As Double = Double.MinValue
            For Each Me_purlin As Purlin In Me
                maximum = Math.Max(maximum, Me_purlin.MaximumZCoordinate_mm())
            Next
            Return maximum
        End Get
    End Property

    Public Default ReadOnly Property Item(ByVal index As Integer) As Purlin
        Get
            ' Indexing is zero-based, and an out-of-range index throws from CollectionBase's inner
            ' list.
            Return DirectCast(List(index), Purlin)
        End Get
    End Property

    Public Function Add(ByVal value As Purlin) As Integer
        Return List.Add(value)
    End Function

End Class
