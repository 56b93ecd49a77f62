' Keeps an ordered list of Rafter objects and offers three ways to find one: by index, by member
' ID, and by a geometric match against a bay. Import adds one rafter per source element, and
' Export writes every rafter in list order. The extent properties combine each rafter's own
' bounding values into one box. NextUniqueID derives a fresh ID by reading the existing IDs as
' integers.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Xml
Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Toolkit5.Projects.BayPurlin

Public Class RafterList
    Inherits CollectionBase

#Region "Internal Charactertics"

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        ' Each call appends exactly one rafter, so the caller loops over the source elements.
        Dim rafter As New Rafter
        rafter.Import(sourceAttributes, sourceNodes)
        Add(rafter)
    End Sub
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            Dim rafter As Rafter
            For Each rafter In Me
                rafter.Export(xmlTextWriter)
            Next
        End With
    End Sub

#End Region

#Region " Helper Properties "

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Minimums start from Double.MaxValue and maximums from Double.MinValue. An empty list
            ' therefore returns those starting values rather than a real coordinate.
            Dim coordinate As Double = Double.MaxValue
            Dim rafter As Rafter
            For Each rafter In Me

                coordinate = Math.Min(coordinate, rafter.MinimumXCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MaxValue
            Dim rafter As Rafter
            For Each rafter In Me
                coordinate = Math.Min(coordinate, rafter.MinimumYCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MaxValue
            Dim rafter As Rafter
            For Each rafter In Me
                coordinate = Math.Min(coordinate, rafter.MinimumZCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MinValue
            Dim rafter As Rafter
            For Each rafter In Me
                coordinate = Math.Max(coordinate, rafter.MaximumXCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MinValue
            Dim rafter As Rafter
            For Each rafter In Me
                coordinate = Math.Max(coordinate, rafter.MaximumYCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim coordinate As Double = Double.MinValue
            Dim rafter As Rafter
            For Each rafter In Me
                coordinate = Math.Max(coordinate, rafter.MaximumZCoordinate_mm)
            Next
            Return coordinate
        End Get
    End Property


#End Region

#Region " Exposed Properties "

    'default property
    Default Public ReadOnly Property Item(ByVal index As Integer) As Rafter
        Get
            ' An index outside 0 to Count - 1 makes the underlying list throw.
            Return CType(List(index), Rafter)
        End Get
    End Property
    'Overload
    Default Public ReadOnly Property Item(ByVal memberId As String) As Rafter
        Get
            Dim rafter As Rafter = Nothing
            Dim testRafter As Rafter
            ' A linear scan that returns the first rafter whose MemberId equals the argument,
            ' compared case-sensitively under Option Compare Binary. No match returns Nothing.
            For Each testRafter In Me
                If testRafter.MemberId = memberId Then
                    rafter = testRafter
                    Exit For
                End If
            Next
            Return rafter
        End Get
    End Property
    'Overload
    Default Public ReadOnly Property Item(ByVal Origin_mm As Point3DF, ByVal frameWidth_mm As Single, _
            ByVal bayOrigin_mm As Point3DF, ByVal bayPosition As BayPositions) As Rafter
        Get
            For Each rafter As Rafter In Me
                With rafter
                    ' Returns the first rafter on the requested bay side whose start X is within 2
                    ' mm of the bay origin X. Its start and end Y must both lie between bayOrigin
                    ' Y - 1 and Origin Y + frameWidth + 1. With bayOrigin (6000, 0), Origin Y 0
                    ' and frameWidth 10000, a rafter starting at x 6001.5 with Y values 0 and
                    ' 10000 matches; one starting at x 6002 does not.
                    If .BayPosition = bayPosition _
                            AndAlso (Math.Abs(.StartCoordinates_mm.x - bayOrigin_mm.X) < 2) _
                            AndAlso (.StartCoordinates_mm.y >= (bayOrigin_mm.Y - 1)) _
                            AndAlso (.StartCoordinates_mm.y <= (Origin_mm.Y + frameWidth_mm + 1)) _
                            AndAlso (.EndCoordinates_mm.y >= (bayOrigin_mm.Y - 1)) _
                            AndAlso (.EndCoordinates_mm.y <= (Origin_mm.Y + frameWidth_mm + 1)) Then
                        Return rafter
                    End If

                End With
            Next
            ' Reached only when no rafter passed every test.
            Return Nothing
        End Get
    End Property
    Public Function Add(ByVal value As Rafter) As Integer
        Return (List.Add(value))
    End Function
    Public ReadOnly Property NextUniqueID() As String
        Get
            Dim currentMax As Integer = 0
            For Each rafter As Rafter In Me
                With rafter
                    ' CInt must succeed on every MemberId, so a non-numeric ID throws. IDs "3" and
                    ' "7" give "8", and an empty list gives "1".
                    If CInt(.MemberId) > currentMax Then
                        currentMax = CInt(.MemberId)
                    End If
                End With
            Next
            Return CStr(currentMax + 1)
        End Get
    End Property

#End Region

End Class
