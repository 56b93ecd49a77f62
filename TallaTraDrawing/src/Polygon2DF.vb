Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
''' <summary>
''' Single precision variation of the Polygon2D structure.
''' </summary>
''' <remarks></remarks>
Public Structure Polygon2DF

    Private _points() As PointF

    Public Property Points() As PointF()
        Get
            Return _points
        End Get
        Set(ByVal value As PointF())
            _points = value
        End Set
    End Property

    ''' <summary>
    ''' True when Points is Nothing, has no elements, or every vertex sits at the origin. Intersect
    ''' returns New Polygon2DF() when there is no overlap, and IntersectsWith detects that here.
    ''' </summary>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            If Not Me.Points Is Nothing Then
                For i As Integer = Me.Points.GetLowerBound(0) To Me.Points.GetUpperBound(0)
                    If Not Me.Points(i).X = 0 OrElse Not Me.Points(i).Y = 0 Then
                        Return False
                    End If
                Next
            End If
            Return True
        End Get
    End Property

    Public Sub New(ByVal points() As PointF)
        _points = points
    End Sub

    ''' <summary>
    ''' Collects A's vertices inside B, B's vertices inside A, and edge crossings lying on both
    ''' outlines. It then orders them by angle around their bounding-box centre, which gives a
    ''' proper outline when the overlap is convex.
    ''' </summary>
    Public Overloads Shared Function Intersect(ByVal polygonA As Polygon2DF, ByVal polygonB As Polygon2DF) As Polygon2DF

        Dim polygonPath_A As GraphicsPath = polygonA.ToGraphicsPath()
        Dim polygonPath_B As GraphicsPath = polygonB.ToGraphicsPath()

        '---------------------------------------------------
        'Find all intersections between polygons.
        '---------------------------------------------------
        Dim pointCount_A, pointCount_B, pointCount_total As Integer
        pointCount_A = CInt(polygonPath_A.PathPoints.Length)
        pointCount_B = CInt(polygonPath_B.PathPoints.Length)
        pointCount_total = pointCount_A + pointCount_B

        Dim sum As PointF
        Dim line_A, line_B, line_temp As Line2DF
        Dim ptA, ptB, ptIntersect, pt_start As PointF
        Dim intersection_count As Integer = 0
        Dim overlap_intersect As Polygon2DF = Nothing
        Dim VisiblesA, VisiblesB As Integer
        ' VB sizes arrays by upper bound. This holds every vertex plus one crossing per edge pair.
        Dim intersections(pointCount_total + (pointCount_A + 1) * (pointCount_B + 1)) As PointF
        Dim new_pt As Boolean

        ' Has one slot more than edges. Indices 0 to pointCount_A-1 hold the edges, with the
        ' closing edge last; the final slot is never read.
        Dim pointsA_Segments(pointCount_A) As Line2DF
        Dim pointsB_Segments(pointCount_B) As Line2DF

        VisiblesA = 0 : VisiblesB = 0
        new_pt = True

        'First move through polygon A's points to :
        '1. Collect those of these points that are visible inside B.
        '2. Find intersection points of A and B.
        '3. Create lines that represent the path of the polygon's individual segments.
        For Each ptA In polygonPath_A.PathPoints
            'Is this one of A's points visible inside B ?
            If polygonPath_B.IsVisible(ptA) Then
                intersections(intersection_count) = ptA
                intersection_count += 1
            End If

            'Find the intersection between polygon A and B.
            'Only calculate an intersection point once, so there is a need to break up the polygon A line into segments.

            If new_pt Then
                new_pt = False
            Else
                With pointsA_Segments(VisiblesA)
                    .StartPoint = pt_start
                    .EndPoint = ptA
                End With
                VisiblesA += 1
            End If

            ' Becomes the start of the next edge. The first point only opens an edge, and each
            ' later point closes one.
            pt_start = ptA

        Next

        ' Closing edge back to the first vertex. With a single point VisiblesA is 0, so StartPoint
        ' must be set before EndPoint reads slot 0.
        With pointsA_Segments(VisiblesA)
            .StartPoint = pt_start
            .EndPoint = pointsA_Segments(0).StartPoint
        End With

        ' pt_start still holds A's last point. Resetting new_pt keeps it out of B's first edge.
        new_pt = True
        'First move through polygon B's points to :
        '1. Collect those of these points that are visible inside A.
        '2. Find intersection points of A and B.
        '3. Create lines that represent the path of the polygon's individual segments.
        For Each ptB In polygonPath_B.PathPoints
            'Is this one of B's points visible inside A ?
            If polygonPath_A.IsVisible(ptB) Then
                intersections(intersection_count) = ptB
                intersection_count += 1
            End If

            If new_pt Then
                new_pt = False
            Else
                With pointsB_Segments(VisiblesB)
                    .StartPoint = pt_start
                    .EndPoint = ptB
                End With
                VisiblesB += 1
            End If

            pt_start = ptB

        Next

        With pointsB_Segments(VisiblesB)
            .StartPoint = pt_start
            .EndPoint = pointsB_Segments(0).StartPoint
        End With


        'Couldn't find anywhere that allowed me to pick out only intersection points that were visible inside of the shape based on a width enlarge for visibility.
        'That feature is implmented on a line vs. line basis and visibility determined only if the outlines are passed through the visibility test.

        Dim thickOutline As New Pen(Color.Black, 2)

        For i As Integer = 0 To VisiblesA
            line_A = pointsA_Segments(i)
            For j As Integer = 0 To VisiblesB
                line_B = pointsB_Segments(j)
                ptIntersect = line_A.Intersect(line_B)
                If Not ptIntersect.IsEmpty Then
                    ' The 2-pixel pen accepts points slightly off an outline, absorbing rounding
                    ' in the computed crossing. A point is kept only if it is near both outlines.
                    If polygonPath_B.IsOutlineVisible(ptIntersect, thickOutline) And _
                        polygonPath_A.IsOutlineVisible(ptIntersect, thickOutline) Then

                        intersections(intersection_count) = ptIntersect
                        intersection_count += 1

                    End If
                End If
            Next
        Next

        thickOutline.Dispose()
        polygonPath_A.Dispose()
        polygonPath_B.Dispose()


        'Sort the intersections based on theta
        If intersection_count > 2 Then
            ' Trims the unused slots so AddPolygon and the sort see only collected points.
            ReDim Preserve intersections(intersection_count - 1)
            'Find the centre point of the polygon.
            Dim intersectionPath As New GraphicsPath()
            intersectionPath.AddPolygon(intersections)
            Dim PolygonPathBounds As RectangleF = intersectionPath.GetBounds()
            intersectionPath.Dispose()
            ' Uses the bounding-box centre, not the vertex average. Bounds X 10 and width 20 give
            ' centre x 20.
            sum.X = PolygonPathBounds.X + PolygonPathBounds.Width / 2
            sum.Y = PolygonPathBounds.Y + PolygonPathBounds.Height / 2

            line_temp.StartPoint = New PointF(0, 0)
            Dim angles(intersections.Length - 1) As Single

            'Find the slopes of the lines from the intersection points to the center.
            Dim pt As New PointF
            For i As Integer = 0 To intersections.Length - 1
                ' Offsets each point by the centre, so its angle is measured around that centre.
                pt = New PointF(intersections(i).X - sum.X, intersections(i).Y - sum.Y)
                line_temp.EndPoint = pt
                angles(i) = line_temp.AngleF()
            Next

            ' Sorts the angles and reorders intersections by the same permutation.
            Array.Sort(angles, intersections)
            overlap_intersect = New Polygon2DF(intersections)
        Else
            ' Fewer than three points cannot enclose an area. The result has Points Nothing, so
            ' IsEmpty is True.
            Return New Polygon2DF()
        End If

        Return overlap_intersect

    End Function

    Public Overloads Function Intersect(ByVal polygon As Polygon2DF) As Polygon2DF
        Return Polygon2DF.Intersect(Me, polygon)
    End Function

    Public Overloads Function IntersectsWith(ByVal polygon As Polygon2DF) As Boolean
        If Me.Intersect(polygon).IsEmpty Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Wraps from the last point to the first, so the closing edge need not be repeated. The sign
    ''' is negated compared with Polygon2D.Area: (0,0),(10,0),(10,10),(0,10) gives -100. An empty
    ''' array gives 0.
    ''' </summary>
    Public Overloads Shared Function Area(ByVal points() As PointF) As Double

        Dim retVal As Double = 0
        Dim point1 As PointF
        Dim point2 As PointF
        Dim lowerBound As Integer
        Dim upperBound As Integer


        '================================================================================================================================================
        'This area calculation also works for weird polygons, not just regular polygons.
        '================================================================================================================================================

        'Area = (1/2)*sum over all sides of ((x1*y2)-(x2*y1))

        lowerBound = points.GetLowerBound(0)
        upperBound = points.GetUpperBound(0)

        For i As Integer = lowerBound To upperBound

            point1 = points(i)

            If i = upperBound Then
                point2 = points(lowerBound)
            Else
                point2 = points(i + 1)
            End If

            retVal -= (((point1.X * point2.Y) - (point2.X * point1.Y)))

        Next

        retVal *= 0.5

        Return retVal

    End Function

    Public Overloads Function Area() As Double
        Return Polygon2DF.Area(Me.Points)
    End Function

    ''' <summary>
    ''' Plain average of the vertices, not the area centroid: (0,0),(10,0),(10,10),(0,10) gives
    ''' (5,5). Extra vertices along one side pull it toward that side.
    ''' </summary>
    Public Overloads Shared Function CentreOfGravity(ByVal points As PointF()) As PointF
        Dim x As Single = 0
        Dim y As Single = 0

        Dim boundsUpper As Integer = points.GetUpperBound(0) + 1

        For i As Integer = points.GetLowerBound(0) To boundsUpper - 1
            x += points(i).X
            y += points(i).Y
        Next

        ' An empty array divides 0 by 0 in Single, giving NaN rather than an exception.
        Dim retVal As New PointF(x / boundsUpper, y / boundsUpper)


        Return retVal


    End Function

    Public Overloads Function CentreOfGravity() As PointF
        Return Polygon2DF.CentreOfGravity(Me.Points)
    End Function


    Public Overloads Shared Function Width(ByVal points As PointF()) As Single

        ' The sentinels start inverted so the first point sets both. An empty array leaves them
        ' untouched and they reset to 0, giving width 0. Example: X of 3, -2 and 7 gives 9.
        Dim maxX As Single = Single.MinValue
        Dim minX As Single = Single.MaxValue

        For i As Integer = points.GetLowerBound(0) To points.GetUpperBound(0)
            maxX = Max(maxX, points(i).X)
            minX = Min(minX, points(i).X)
        Next

        If minX = Single.MaxValue Then minX = 0
        If maxX = Single.MinValue Then maxX = 0

        Dim retVal As Single = Abs(maxX - minX)


        Return retVal
    End Function

    Public Overloads Function Width() As Single
        Return Polygon2DF.Width(Me.Points)
    End Function


    Public Overloads Shared Function Height(ByVal points As PointF()) As Single

        ' Follows the same rules as Width. An empty array gives 0.
        Dim maxY As Single = Single.MinValue
        Dim minY As Single = Single.MaxValue

        For i As Integer = points.GetLowerBound(0) To points.GetUpperBound(0)
            maxY = Max(maxY, points(i).Y)
            minY = Min(minY, points(i).Y)
        Next

        If minY = Single.MaxValue Then minY = 0
        If maxY = Single.MinValue Then maxY = 0

        Dim retVal As Single = Abs(maxY - minY)


        Return retVal
    End Function

    Public Overloads Function Height() As Single
        Return Polygon2DF.Height(Me.Points)
    End Function

    Public Overloads Function ToPointsF() As PointF()
        Return Me.Points
    End Function

    ''' <summary>
    ''' Builds a new array, leaving the original points unchanged. Example: viewHeight 400,
    ''' bottomBorder 10 and Y 50 give screen y 340.
    ''' </summary>
    Public Overloads Function ToPolygon2DF_OnScreenPlan(ByVal viewHeight As Single, _
                                                  ByVal leftBorder As Single, ByVal bottomBorder As Single) As Polygon2DF

        'In this type of coordinate systemoriented, y = 0 is located at the bottom of the screen. Higher values push vertices away from the viewer.
        Dim ptsF(Me.Points.GetLength(0) - 1) As PointF
        For i As Integer = ptsF.GetLowerBound(0) To ptsF.GetUpperBound(0)
            ptsF(i).X = Me.Points(i).X + leftBorder
            ptsF(i).Y = (viewHeight - bottomBorder) - Me.Points(i).Y
        Next
        Dim polygon As New Polygon2DF(ptsF)
        Return polygon

    End Function

    ''' <summary>
    ''' GraphicsPath is disposable, and the caller owns the returned path.
    ''' </summary>
    Public Overloads Function ToGraphicsPath() As GraphicsPath

        Dim retVal As New Drawing2D.GraphicsPath()

        retVal.StartFigure()
        retVal.AddPolygon(Me.Points)
        retVal.CloseFigure()

        Return retVal

    End Function


End Structure
