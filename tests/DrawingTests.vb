Imports TallaTra.Drawing

Public Class DrawingTests

  <Fact>
  Public Sub LineAngleLengthAndCrossing()
    ' A 3-4-5 triangle: the line from (0, 0) to (3, 4) has length 5 and an angle of atan(4 / 3) =
    ' 53.13 degrees.
    Dim line As New Line2DF(New PointF(0, 0), New PointF(3, 4))
    Assert.Equal(5.0F, line.LengthF, 3)
    Assert.Equal(53.13, line.AngleR, 2)
    ' Taken from (3, 4) back to the origin, the angle is 53.13 − 180 = −126.87, so angles run
    ' between −180 and 180.
    Assert.Equal(-126.87, Line2DR.AngleR(New Point2DR(3, 4), New Point2DR(0, 0)), 2)
    ' The length is √(9 + 16 + 144) = 13; the slope checked is 36.87 degrees, the angle whose
    ' tangent is 3 / 4.
    Assert.Equal(36.87, New Line3DR(New Point3DR(0, 0, 0), New Point3DR(3, 4, 12)).YXSlope_degreesR, 2)
    Assert.Equal(13, Line3DR.LengthR(New Point3DR(0, 0, 0), New Point3DR(3, 4, 12)), 6)
    Dim crossing As PointF = New Line2DF(New PointF(0, 0), New PointF(2, 2)).Intersect(New Line2DF(New PointF(0, 2), New PointF(2, 0)))
    Assert.Equal(New PointF(1, 1), crossing)
  End Sub

  <Fact>
  Public Sub ModelAndScreenTransformsRoundTrip()
    Dim model As New Point3DR(100, 50, 30)
    ' With 400, 10 and 20, screen x is a coordinate plus 10 and screen y is 400 − a coordinate −
    ' 20: plan maps x and y, (100, 50) to (110, 330); along maps y and z, giving (60, 350); across
    ' maps x and z, giving (110, 350); each way back sets the dropped coordinate to 0.
    Dim plan As Point3DR = model.ToPoint3DR_OnScreenPlan(400, 10, 20)
    Assert.Equal("110, 330, 30", plan.ToString())
    Assert.Equal("100, 50, 0", Point3DR.FromPoint_OnScreenPlan(New Point(110, 330), 400, 10, 20).ToString())
    Dim along As Point3DR = model.ToPoint3DR_OnScreenAlong(400, 10, 20)
    Assert.Equal("60, 350, 100", along.ToString())
    Assert.Equal("0, 50, 30", Point3DR.FromPoint_OnScreenAlong(New Point(60, 350), 400, 10, 20).ToString())
    Dim across As Point3DR = model.ToPoint3DR_OnScreenAcross(400, 10, 20)
    Assert.Equal("110, 350, 50", across.ToString())
    Assert.Equal("100, 0, 30", Point3DR.FromPoint_OnScreenAcross(New Point(110, 350), 400, 10, 20).ToString())
    Dim polygon As New Polygon2DF(New PointF() {New PointF(100, 50)})
    Assert.Equal(plan.ToPointF(), polygon.ToPolygon2DF_OnScreenPlan(400, 10, 20).Points(0))
  End Sub

  <Fact>
  Public Sub PolygonOverlapAndArea()
    Dim a As Polygon2DF = Square(0, 0, 10)
    Dim b As Polygon2DF = Square(5, 5, 10)
    ' The program negates the area of an overlap (wind zone loads) to get a positive figure.
    Dim overlap As Polygon2DF = a.Intersect(b)
    ' The squares 0 to 10 and 5 to 15 overlap in a 5 by 5 square, area 25.
    Assert.Equal(25, -overlap.Area(), 3)
    Assert.True(a.IntersectsWith(b))
    Assert.False(a.IntersectsWith(Square(20, 0, 10)))
    ' Polygon2DF gives −100 for this corner order, where Polygon2DR and Polygon2D give +100 for
    ' the same order.
    Assert.Equal(-100, a.Area(), 6)
  End Sub

  <Fact>
  Public Sub PolygonOverlapWithSharedVertices()
    ' A square with a point in the middle of each side, over itself: many pairs of edges meet
    ' at its corners.
    Dim b As New Polygon2DF(New PointF() {New PointF(10, 10), New PointF(15, 10), New PointF(20, 10), New PointF(20, 15), _
                                          New PointF(20, 20), New PointF(15, 20), New PointF(10, 20), New PointF(10, 15)})
    ' The polygon intersected with itself must keep all 100 square units although many of its
    ' edges meet at the corners.
    Assert.Equal(100, -b.Intersect(b).Area(), 3)
  End Sub

  ' Each Area counts the edge from the last point back to the first.
  <Fact>
  Public Sub PolygonAreasCloseTheOutline()
    Assert.Equal(100, Polygon2DR.Area(New Point2DR() {New Point2DR(1, 1), New Point2DR(11, 1), New Point2DR(11, 11), New Point2DR(1, 11)}), 6)
    Assert.Equal(100, Polygon2D.Area(New Point() {New Point(1, 1), New Point(11, 1), New Point(11, 11), New Point(1, 11)}), 6)
    ' Repeating the first point adds a zero-length closing edge, so the area stays 100.
    Assert.Equal(100, Polygon2D.Area(New Point() {New Point(1, 1), New Point(11, 1), New Point(11, 11), New Point(1, 11), New Point(1, 1)}), 6)
  End Sub

  Private Shared Function Square(ByVal x As Single, ByVal y As Single, ByVal side As Single) As Polygon2DF
    Return New Polygon2DF(New PointF() {New PointF(x, y), New PointF(x + side, y), New PointF(x + side, y + side), New PointF(x, y + side)})
  End Function

End Class
