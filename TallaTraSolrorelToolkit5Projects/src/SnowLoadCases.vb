Imports System.IO
Imports System.Reflection

''' <summary>
''' Typed collection of snow load cases for a project. The parent is expected to be a Project,
''' because Location, BasicSnowLoad_Sb_kNm2 and SiteSnowLoad_So_kNm2 all pass through to its
''' Site.
''' </summary>
Public Class SnowLoadCases
    Inherits CollectionBase

#Region " Private storage "
    ''' <summary>
    ''' Support for the event
    ''' </summary>
    ''' <remarks></remarks>
    Public Event BasicSnowLoadChanged As EventHandler

    Dim _parent As Object = Nothing
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Constructor for serializing
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As Object)
        Me.New()
        _parent = parent
    End Sub
    Public Function Add(ByVal value As SnowLoadCase) As Integer
        ' The case's parent is set to this collection before the case is stored. Remove does
        ' not clear it.
        value.Parent = Me
        Return MyBase.List.Add(value)
    End Function
    Public Sub Remove(ByVal value As SnowLoadCase)
        MyBase.List.Remove(value)
    End Sub
    Public Function IndexOf(ByVal value As SnowLoadCase) As Integer
        Return MyBase.List.IndexOf(value)
    End Function
    ''' <summary>
    ''' Finds the worst case unfactored snow load from all the snowcases
    ''' </summary>
    ''' <param name="bayPurlin">Bay purlin to examine.</param>
    ''' <param name="purlinCoverWidthPolygon">Purlin cover width polygon.</param>
    ''' <param name="purlinBayPosition">The position of the bay purlin within a bay.</param>
    ''' <returns>Double</returns>
    ''' <remarks>Also sets the purlin parameters for snow drift along the length of a bay.</remarks>
  Public Function WorstCase_UnfactoredSnowLoad_kNm2(ByVal bayPurlin As BayPurlin, ByVal purlinCoverWidthPolygon As TallaTra.Drawing.Polygon2DF, ByVal purlinBayPosition As BayPurlin.BayPositions) As Double
     ' Starts at 0 and only rises, so the result is never negative. It stays 0 when no
     ' across-building drift reaches the purlin. Drifts along the bay never change it; they
     ' only write their values onto bayPurlin.
     Dim result As Double = 0

     ' Taken from drift 1 of each case and reused for the drift 2 check below.
     Dim driftType As SnowLoadCase.DriftTypes
     Dim driftPolygon As Drawing.Polygon2DF

     For Each snowCase As SnowLoadCase In Me
        driftType = snowCase.DriftType
        driftPolygon = snowCase.Drift1_PlanPolygon

        ' Does the drift polygon intersect the purlin cover width polygon?
        If driftPolygon.IntersectsWith(purlinCoverWidthPolygon) = True Then

           If driftType = SnowLoadCase.DriftTypes.DriftAcrossBuilding Then
              ' A drift across the building

              ' Determine in which bay the drift polygon is in.
              ' First, get the drift polygon centre of gravity.
              Dim driftPolygonCentreOfGravity As PointF
              driftPolygonCentreOfGravity = driftPolygon.CentreOfGravity
              Dim driftPolygonYCoordinate As Double
              driftPolygonYCoordinate = driftPolygonCentreOfGravity.Y

              Dim driftBayPosition As BayPurlin.BayPositions
              ' The drift's centre of gravity decides the slope. Below the left hand apex Y it
              ' is the left hand slope; on or above it, the right hand slope.
              If driftPolygonYCoordinate < bayPurlin.Span1Bay.LeftHandApexY_mm Then
                 driftBayPosition = BayPurlin.BayPositions.LeftHand
              Else
                 driftBayPosition = BayPurlin.BayPositions.RightHand
              End If

              ' Only examine the drift if it is across the same slope of bay as that which the purlin belongs to.
              If purlinBayPosition = driftBayPosition Then
                 ' Get the drift polygon bounding box.
                 Dim driftPolygonBoundingBox As RectangleF
                 driftPolygonBoundingBox = driftPolygon.ToGraphicsPath.GetBounds

                 ' Get the purlin cover width polygon bounding box.
                 Dim purlinCoverWidthPolygonBoundingBox As RectangleF
                 purlinCoverWidthPolygonBoundingBox = purlinCoverWidthPolygon.ToGraphicsPath.GetBounds

                 ' Get the drift polygon bounding box top (for the left hand bay).
                 Dim driftPolygonLeftHandBayTop_mm As Double
                 ' Distances are measured from the drift edge where the load equals Sd1. On
                 ' the left hand slope that is the bounding box Top, and distance grows with
                 ' Y. On the right hand slope it is the Bottom, and distance grows as Y falls.
                 If purlinBayPosition = BayPurlin.BayPositions.LeftHand Then
                    driftPolygonLeftHandBayTop_mm = driftPolygonBoundingBox.Top
                 Else
                    driftPolygonLeftHandBayTop_mm = driftPolygonBoundingBox.Bottom
                 End If

                 ' Get the distance from the drift polygon bounding box top
                 ' (for the left hand bay) to the purlin cover width polygon bounding box bottom.
                 Dim driftTopToPurlinCoverWidthBottomDistance_mm As Double

                 If purlinBayPosition = BayPurlin.BayPositions.LeftHand Then
                    ' Left hand slope example: with the drift Top at 1000 mm and the cover
                    ' width spanning 1500 to 2300 mm, this gives 500 mm and the next distance
                    ' gives 1300 mm. Right hand slope example: with the drift Bottom at 5000
                    ' mm and the cover width spanning 3800 to 4600 mm, this gives 400 mm and
                    ' the next gives 1200 mm.
                    driftTopToPurlinCoverWidthBottomDistance_mm = purlinCoverWidthPolygonBoundingBox.Top - driftPolygonLeftHandBayTop_mm
                 Else
                    driftTopToPurlinCoverWidthBottomDistance_mm = driftPolygonLeftHandBayTop_mm - purlinCoverWidthPolygonBoundingBox.Bottom
                 End If

                 ' Get the distance from the drift polygon bounding box top
                 ' (for the left hand drift) to the purlin cover width polygon bounding box bottom.
                 Dim driftTopToPurlinCoverWidthTopDistance_mm As Double

                 If purlinBayPosition = BayPurlin.BayPositions.LeftHand Then
                    driftTopToPurlinCoverWidthTopDistance_mm = purlinCoverWidthPolygonBoundingBox.Bottom - driftPolygonLeftHandBayTop_mm
                 Else
                    driftTopToPurlinCoverWidthTopDistance_mm = driftPolygonLeftHandBayTop_mm - purlinCoverWidthPolygonBoundingBox.Top
                 End If

                 ' Note that the word 'top' is used loosely to mean the top of the rectangle
                 ' depending upon whether the left hand bay slope is considered as being
                 ' left-down-right and therefore anything in the right hand bay appears to be
                 ' below the left hand bay or if the left hand bay slope is considered as being
                 ' left-up-centre such that it appears above the right hand bay.

                 ' Get the drift unfactored drift loads.
                 Dim driftUnfactoredSnowDriftLoadAtPurlinCoverWidthTop_kNm2 As Double
                 ' The load falls linearly from Sd1 at the drift edge. Distances are converted
                 ' from mm to m to match a per-metre gradient. Neither distance is clamped, so
                 ' a cover width edge past either end of the drift is extrapolated along the
                 ' same line.
                 driftUnfactoredSnowDriftLoadAtPurlinCoverWidthTop_kNm2 = snowCase.DriftLoad_Sd1_kNm2 - (driftTopToPurlinCoverWidthTopDistance_mm / 1000) * snowCase.Drift1_UnfactoredSnowDriftLoadGradient
                 Dim driftUnfactoredSnowDriftLoadAtPurlinCoverWidthBottom_kNm2 As Double
                 driftUnfactoredSnowDriftLoadAtPurlinCoverWidthBottom_kNm2 = snowCase.DriftLoad_Sd1_kNm2 - (driftTopToPurlinCoverWidthBottomDistance_mm / 1000) * snowCase.Drift1_UnfactoredSnowDriftLoadGradient

                 ' Calculate the average unfactored drift load across the purlin in the bay.
                 Dim driftUnfactoredSnowDriftLoadAtPurlin_kNm2 As Double
                 ' Averaging the two edge loads of a linear profile gives the load at the
                 ' middle of the cover width. With Sd1 2.0 kN/m², a gradient of 0.5 kN/m² per
                 ' m and distances of 500 and 1300 mm, the edge loads are 1.75 and 1.35 and
                 ' the average is 1.55.
                 driftUnfactoredSnowDriftLoadAtPurlin_kNm2 = (driftUnfactoredSnowDriftLoadAtPurlinCoverWidthTop_kNm2 + driftUnfactoredSnowDriftLoadAtPurlinCoverWidthBottom_kNm2) / 2

                 ' Is this the highest unfactored snow load from the drift for this snow case?
                 If driftUnfactoredSnowDriftLoadAtPurlin_kNm2 > result Then
                    result = driftUnfactoredSnowDriftLoadAtPurlin_kNm2
                 End If
              End If

           Else ' Snow drift along the length of the bay
              ' Firstly calculate the unfactored load.

              ' We have a snow drift running along the length of the bay.
              ' As the purlin runs up the slope, the drift load will lessen so we need to work out
              ' the load for each part of the purlin at the edge of the snow drift load
              ' considerations for data placed in UnfactoredSnowDriftAlongLoad_kNm2
              ' - The value at the end of inner parts of the bay should be that at the left hand side of the drift.
              ' - The value at the end of outer parts of the bay should be that at the right hand side of the drift.

              ' Determine whether this bay purlin is in the end bays of a slope.
              Dim baySpanStartBayIndex As Integer
              baySpanStartBayIndex = bayPurlin.StartBayIndex
              Dim baySpanNumberOfBays As Integer
              baySpanNumberOfBays = bayPurlin.NumberOfBaySpans

              Dim endBayIndex As Integer
              ' With StartBayIndex 0 and 6 bay spans, the end bay is 5. Bays 0 and 1 then
              ' count as the up slope end, and bays 4 and 5 as the down slope end.
              endBayIndex = baySpanStartBayIndex + (baySpanNumberOfBays - 1)

              Dim bayUpSlopeIndex As Integer
              bayUpSlopeIndex = baySpanStartBayIndex + 1

              Dim bayDownSlopeIndex As Integer
              bayDownSlopeIndex = endBayIndex - 1

              Dim purlinBayIndex As Integer
              purlinBayIndex = bayPurlin.BayIndex

              Dim purlinLastBayIndex As Integer
              If bayPurlin.SpanType = BayPurlin.SpanTypes.DoubleSpan Then
                 ' A double span purlin also covers the second bay in the pair
                 purlinLastBayIndex = purlinBayIndex + 1
              Else
                 purlinLastBayIndex = purlinBayIndex
              End If

              ' A purlin counts as an end purlin if its first bay is within the first two
              ' bays, or its last covered bay is within the last two. In the example, a double
              ' span purlin starting at bay 3 covers bay 4 and counts. One starting at bay 2
              ' covers only bays 2 and 3 and does not count. With three bays or fewer, every
              ' purlin counts.
              If purlinBayIndex <= bayUpSlopeIndex OrElse purlinLastBayIndex >= bayDownSlopeIndex Then
                 ' Up slope end or down slope end drift running along the length of the bay
                 Dim building As BuildingDimensions = Project.SharedInstance.BuildingDimensions

                 Dim heightOf_ho1_Up_mm As Double
                 ' The obstruction height is reduced by the rise of the roof over the cover
                 ' width. With ho1 1500 mm, a slope tangent of 0.1 and 2000 mm of cover width
                 ' down slope from the eaves, the height used is 1300 mm.
                 heightOf_ho1_Up_mm = snowCase.ObstructionVerticalHeights_ho1_mm - bayPurlin.BaySlope_tan * bayPurlin.CoverWidthDownSlopeFromEavesOnSlope_mm

                 Dim wDriftLoad_Up_kNm2 As Double
                 Dim wDriftLength_Up_m As Double

                 ' A temporary case, never added to any collection, reuses the drift load and
                 ' length calculation with the building length as b1 and the reduced height as
                 ' ho1. CInt rounds both values to the nearest whole millimetre, with halves
                 ' going to even.
                 With New SnowLoadCase()
                    .Parent = snowCase.Parent
                    .DriftScenario = snowCase.DriftScenario()
                    .HorizontalDimension_b1_mm = CInt(building.OverallLength_mm)
                    .ObstructionVerticalHeights_ho1_mm = CInt(heightOf_ho1_Up_mm)

                    wDriftLoad_Up_kNm2 = .DriftLoad_Sd1_kNm2
                    wDriftLength_Up_m = .DriftLength_Ls1_m
                 End With

                 Dim heightOf_ho1_Down_mm As Double
                 ' Same as above, but using the cover width up slope from the eaves, which
                 ' gives the other end of the purlin's height range.
                 heightOf_ho1_Down_mm = snowCase.ObstructionVerticalHeights_ho1_mm - bayPurlin.BaySlope_tan * bayPurlin.CoverWidthUpSlopeFromEavesOnSlope_mm

                 Dim wDriftLoad_Down_kNm2 As Double
                 Dim wDriftLength_Down_m As Double

                 With New SnowLoadCase()
                    .Parent = snowCase.Parent
                    .DriftScenario = snowCase.DriftScenario()
                    .HorizontalDimension_b1_mm = CInt(building.OverallLength_mm)
                    .ObstructionVerticalHeights_ho1_mm = CInt(heightOf_ho1_Down_mm)

                    wDriftLoad_Down_kNm2 = .DriftLoad_Sd1_kNm2
                    wDriftLength_Down_m = .DriftLength_Ls1_m
                 End With

                 ' Calculate the average unfactored drift load along the bay and the average drift length
                 Dim wUnFactoredSnowLoad_kNm2 As Double
                 ' With end drift loads of 1.2 and 0.8 kN/m², this stores 1.0. The drift
                 ' length is averaged the same way.
                 wUnFactoredSnowLoad_kNm2 = (wDriftLoad_Up_kNm2 + wDriftLoad_Down_kNm2) / 2

                 Dim wSnowDriftTotalLength_m As Double
                 ' Both values are written onto the purlin for every matching case. With
                 ' several along-bay drifts, the last case in the collection wins, not the
                 ' largest.
                 wSnowDriftTotalLength_m = (wDriftLength_Up_m + wDriftLength_Down_m) / 2

                 ' Set the unfactored snow drift load (bay, uniform along length (depths))
                 bayPurlin.UnfactoredSnowDriftAlongLoad_kNm2 = wUnFactoredSnowLoad_kNm2

                 ' For along length, set the snow drift length (bay, uniform along length (depths))
                 bayPurlin.SnowDriftAlongLength_m = wSnowDriftTotalLength_m

              End If

           End If ' Drift across or drift along bay
        End If ' Drift 1 intersects purlin width polygon

        ' Is there a drift 2?
        If snowCase.Drift2Applicable = True Then
           ' Drift 2 is checked for every case, whether or not drift 1 reached the purlin.
           driftPolygon = snowCase.Drift2_PlanPolygon

           ' Does the drift polygon intersect the purlin cover width polygon?
           If driftPolygon.IntersectsWith(purlinCoverWidthPolygon) = True Then

              ' Determine in which bay the drift polygon is in.
              ' First, get the drift polygon centre of gravity.
              Dim driftPolygonCentreOfGravity As PointF
              driftPolygonCentreOfGravity = driftPolygon.CentreOfGravity
              Dim driftPolygonYCoordinate As Double
              driftPolygonYCoordinate = driftPolygonCentreOfGravity.Y

              Dim driftBayPosition As BayPurlin.BayPositions
              If driftPolygonYCoordinate < bayPurlin.Span1Bay.LeftHandApexY_mm Then
                 driftBayPosition = BayPurlin.BayPositions.LeftHand
              Else
                 driftBayPosition = BayPurlin.BayPositions.RightHand
              End If

              ' Only examine a drift across the building, and only if it is across the same slope of bay as that which the purlin belongs to.
              If purlinBayPosition = driftBayPosition AndAlso driftType = SnowLoadCase.DriftTypes.DriftAcrossBuilding Then
                 ' Get the drift polygon bounding box.
                 Dim driftPolygonBoundingBox As RectangleF
                 driftPolygonBoundingBox = driftPolygon.ToGraphicsPath.GetBounds

                 ' Get the purlin cover width polygon bounding box.
                 Dim purlinCoverWidthPolygonBoundingBox As RectangleF
                 purlinCoverWidthPolygonBoundingBox = purlinCoverWidthPolygon.ToGraphicsPath.GetBounds

                 ' Get the drift polygon bounding box top (for the left hand bay).
                 Dim driftPolygonLeftHandBayTop_mm As Double
                 If purlinBayPosition = BayPurlin.BayPositions.LeftHand Then
                    driftPolygonLeftHandBayTop_mm = driftPolygonBoundingBox.Top
                 Else
                    driftPolygonLeftHandBayTop_mm = driftPolygonBoundingBox.Bottom
                 End If

                 ' Get the distance from the drift polygon bounding box top
                 ' (for the left hand bay) to the purlin cover width polygon bounding box bottom.
                 Dim driftTopToPurlinCoverWidthBottomDistance_mm As Double

                 If purlinBayPosition = BayPurlin.BayPositions.LeftHand Then
                    driftTopToPurlinCoverWidthBottomDistance_mm = purlinCoverWidthPolygonBoundingBox.Top - driftPolygonLeftHandBayTop_mm
                 Else
                    driftTopToPurlinCoverWidthBottomDistance_mm = driftPolygonLeftHandBayTop_mm - purlinCoverWidthPolygonBoundingBox.Bottom
                 End If

                 ' Get the distance from the drift polygon bounding box top
                 ' (for the left hand drift) to the purlin cover width polygon bounding box bottom.
                 Dim driftTopToPurlinCoverWidthTopDistance_mm As Double

                 If purlinBayPosition = BayPurlin.BayPositions.LeftHand Then
                    driftTopToPurlinCoverWidthTopDistance_mm = purlinCoverWidthPolygonBoundingBox.Bottom - driftPolygonLeftHandBayTop_mm
                 Else
                    driftTopToPurlinCoverWidthTopDistance_mm = driftPolygonLeftHandBayTop_mm - purlinCoverWidthPolygonBoundingBox.Top
                 End If

                 ' Note that the word 'top' is used loosely to mean the top of the rectangle
                 ' depending upon whether the left hand bay slope is considered as being
                 ' left-down-right and therefore anything in the right hand bay appears to be
                 ' below the left hand bay or if the left hand bay slope is considered as being
                 ' left-up-centre such that it appears above the right hand bay.

                 ' Get the drift unfactored drift loads.
                 Dim driftUnfactoredSnowDriftLoadAtPurlinCoverWidthTop_kNm2 As Double
                 driftUnfactoredSnowDriftLoadAtPurlinCoverWidthTop_kNm2 = snowCase.DriftLoad_Sd2_kNm2 - (driftTopToPurlinCoverWidthTopDistance_mm / 1000) * snowCase.Drift2_UnfactoredSnowDriftLoadGradient
                 Dim driftUnfactoredSnowDriftLoadAtPurlinCoverWidthBottom_kNm2 As Double
                 driftUnfactoredSnowDriftLoadAtPurlinCoverWidthBottom_kNm2 = snowCase.DriftLoad_Sd2_kNm2 - (driftTopToPurlinCoverWidthBottomDistance_mm / 1000) * snowCase.Drift2_UnfactoredSnowDriftLoadGradient

                 ' Calculate the average unfactored drift load across the purlin in the bay.
                 Dim driftUnfactoredSnowDriftLoadAtPurlin_kNm2 As Double
                 driftUnfactoredSnowDriftLoadAtPurlin_kNm2 = (driftUnfactoredSnowDriftLoadAtPurlinCoverWidthTop_kNm2 + driftUnfactoredSnowDriftLoadAtPurlinCoverWidthBottom_kNm2) / 2

                 ' Is this the highest unfactored snow load from the drift for this snow case?
                 If driftUnfactoredSnowDriftLoadAtPurlin_kNm2 > result Then
                    result = driftUnfactoredSnowDriftLoadAtPurlin_kNm2
                 End If
              End If

           End If

        End If

     Next snowCase

     Return result

  End Function
#End Region

#Region " Public properties "
    ''' <summary>
    ''' For serializing
    ''' </summary>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlIgnore()> _
     Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property
    Public Property Location() As String
        Get
            With CType(_parent, TallaTra.Solrorel.Toolkit5.Projects.Project)
                Return .Site.Location
            End With
        End Get
        Set(ByVal Value As String)
            With CType(_parent, TallaTra.Solrorel.Toolkit5.Projects.Project)
                .Site.Location = Value
            End With
        End Set
    End Property
    Public Property BasicSnowLoad_Sb_kNm2() As Double
        Get
            With CType(_parent, TallaTra.Solrorel.Toolkit5.Projects.Project)
                Return .Site.BasicSnowLoad_Sb_kNm2
            End With
        End Get
        Set(ByVal Value As Double)
            With CType(_parent, TallaTra.Solrorel.Toolkit5.Projects.Project)
                With .Site
              ' Exact comparison, so the event fires only when the stored value actually
              ' changes. Setting the same value again raises nothing.
              If Value <> .BasicSnowLoad_Sb_kNm2 Then
                 .BasicSnowLoad_Sb_kNm2 = Value
                 RaiseEvent BasicSnowLoadChanged(Me, EventArgs.Empty)
              End If
                End With
            End With
        End Set
    End Property
    Public ReadOnly Property SiteSnowLoad_So_kNm2() As Double
        Get
            With CType(_parent, TallaTra.Solrorel.Toolkit5.Projects.Project)
                Dim wSo As Double
                Dim Zs As Double = .Site.SiteAltitude_m
                ' The site snow load moves away from Sb by 0.1·Sb + 0.09 for every 100 m of
                ' altitude above or below 100 m. With Sb 0.5 kN/m² the step is 0.14, giving
                ' 0.71 at 250 m and 0.36 at 0 m. At exactly 100 m the result equals Sb.
                Dim wAltitudeAdjustment As Double = ((0.1 * BasicSnowLoad_Sb_kNm2) + 0.09)
                'we're looking at the site altitude to base our results off. Anyting above 100m adjust in one way, anything below adjust in the opposite way.
                If _
                Zs > 100 Then
                    wSo = BasicSnowLoad_Sb_kNm2 + (wAltitudeAdjustment * ((Zs - 100) / 100))
                Else
                    ' There is no lower limit, so an altitude below zero keeps reducing the
                    ' load.
                    wSo = BasicSnowLoad_Sb_kNm2 - (wAltitudeAdjustment * ((100 - Zs) / 100))
                End If
                Return wSo
            End With
        End Get
    End Property
#End Region

#Region " Public default property "
    Default Public ReadOnly Property Item(ByVal index As Integer) As SnowLoadCase
        Get
            Return CType(MyBase.List(index), SnowLoadCase)
        End Get
    End Property
#End Region

#Region " Private methods "
    Private Sub Log(ByVal logText As String)
        Dim sWriter As StreamWriter = New StreamWriter(ApplicationStartupPath() + "\" + Now.ToString("dd-MM-yyyy") + ".log", True)
        sWriter.WriteLine(Now.ToString + " : " + logText)
        sWriter.Close()
    End Sub
    Private Function ApplicationStartupPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
    End Function
#End Region

End Class
