' Holds hip rakers in an untyped CollectionBase list and adds typed access, XML round-tripping and
' combined bounds. Each Import call builds and appends exactly one raker, so a reader calls it
' once per raker element, and Export writes the rakers back in list order. Every lookup scans the
' list in order and returns the first match, or Nothing.
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Solrorel.Toolkit5.Projects.BayPurlin
Imports System.Xml
Imports TallaTra.Drawing

Public Class HipRakerList
    Inherits CollectionBase
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds a new raker from one element's attributes and children and appends it. Ids are not
    ''' compared, so importing the same element twice gives two entries.
    ''' </summary>
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        Dim raker As New HipRaker()
        raker.Import(sourceAttributes, sourceNodes)
        Add(raker)
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            For Each raker As HipRaker In Me
                raker.Export(xmlTextWriter)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Starts at Double.MaxValue so that the first raker always lowers it, which means an empty
    ''' list returns Double.MaxValue itself. The other minimum properties follow the same pattern.
    ''' </summary>
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            Dim minimumXCoordinate_mmRet As Double = Double.MaxValue

            For Each raker As HipRaker In Me
                minimumXCoordinate_mmRet = Math.Min(minimumXCoordinate_mmRet, raker.MinimumXCoordinate_mm)
            Next

            Return minimumXCoordinate_mmRet
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim minimumYCoordinate_mmRet As Double = Double.MaxValue

            For Each raker As HipRaker In Me
                minimumYCoordinate_mmRet = Math.Min(minimumYCoordinate_mmRet, raker.MinimumYCoordinate_mm)
            Next

            Return minimumYCoordinate_mmRet
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim minimumZCoordinate_mmRet As Double = Double.MaxValue

            For Each raker As HipRaker In Me
                minimumZCoordinate_mmRet = Math.Min(minimumZCoordinate_mmRet, raker.MinimumZCoordinate_mm)
            Next

            Return minimumZCoordinate_mmRet
        End Get
    End Property

    ''' <summary>
    ''' Starts at Double.MinValue, the most negative Double, so an empty list returns that value;
    ''' the other maximum properties work the same way.
    ''' </summary>
    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Dim maximumXCoordinate_mmRet As Double = Double.MinValue

            For Each raker As HipRaker In Me
                maximumXCoordinate_mmRet = Math.Max(maximumXCoordinate_mmRet, raker.MaximumXCoordinate_mm)
            Next

            Return maximumXCoordinate_mmRet
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim maximumYCoordinate_mmRet As Double = Double.MinValue

            For Each raker As HipRaker In Me
                maximumYCoordinate_mmRet = Math.Max(maximumYCoordinate_mmRet, raker.MaximumYCoordinate_mm)
            Next

            Return maximumYCoordinate_mmRet
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim maximumZCoordinate_mmRet As Double = Double.MinValue

            For Each raker As HipRaker In Me
                maximumZCoordinate_mmRet = Math.Max(maximumZCoordinate_mmRet, raker.MaximumZCoordinate_mm)
            Next

            Return maximumZCoordinate_mmRet
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As HipRaker
        Get
            ' Indexing follows CollectionBase rules, so an index outside 0 to Count-1 throws.
            Return DirectCast(List(index), HipRaker)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal memberId As String) As HipRaker
        Get
            For Each raker As HipRaker In Me
                ' Returns the first raker with this id, or Nothing once the scan ends without a
                ' match.
                If raker.MemberId = memberId Then
                    Return raker
                End If
            Next
            Return Nothing
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Origin_mm As Point3DF, ByVal frameWidth_mm As Single, ByVal bayOrigin_mm As Point3DF, ByVal bayPosition As BayPositions, ByVal alongTheBuilding As Boolean) As HipRaker
        Get
            ' Picks which side rule to compare: BayPositionAlong (y direction) when
            ' alongTheBuilding is set, otherwise BayPositionAcross (x direction). The remaining
            ' tests are the same in both branches.
            If alongTheBuilding Then
                For Each raker As HipRaker In Me
                    With raker
                        If .BayPositionAlong = bayPosition Then
                            ' The start x must be within 2 mm of the bay origin x, and both end y
                            ' values must lie between bayOrigin.Y - 1 and Origin.Y + frameWidth +
                            ' 1. For example, with bayOrigin (5000, 0), Origin.Y 0 and frameWidth
                            ' 6000, a raker from (5001, 0) to (5001, 3000) on the requested side
                            ' matches.
                            If Math.Abs(.StartCoordinates_mm.x - bayOrigin_mm.X) < 2.0 Then
                                If .StartCoordinates_mm.y >= bayOrigin_mm.Y - 1 AndAlso .StartCoordinates_mm.y <= Origin_mm.Y + frameWidth_mm + 1 Then
                                    If .EndCoordinates_mm.y >= bayOrigin_mm.Y - 1 AndAlso .EndCoordinates_mm.y <= Origin_mm.Y + frameWidth_mm + 1 Then
                                        Return raker
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            Else
                For Each raker As HipRaker In Me
                    With raker
                        If .BayPositionAcross = bayPosition Then
                            If Math.Abs(.StartCoordinates_mm.x - bayOrigin_mm.X) < 2.0 Then
                                If .StartCoordinates_mm.y >= bayOrigin_mm.Y - 1 AndAlso .StartCoordinates_mm.y <= Origin_mm.Y + frameWidth_mm + 1 Then
                                    If .EndCoordinates_mm.y >= bayOrigin_mm.Y - 1 AndAlso .EndCoordinates_mm.y <= Origin_mm.Y + frameWidth_mm + 1 Then
                                        Return raker
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            End If
            ' Reached when no raker in the chosen branch passed every test.
            Return Nothing
        End Get
    End Property

    Public Function Add(ByVal value As HipRaker) As Integer
        ' Returns the new item's index in the underlying list.
        Return List.Add(value)
    End Function
End Class
