Public Structure Polygon2DR

    Private _points() As Point2DR

    ''' <summary>
    ''' A series of points. Connecting the last point and the first point completes the polygon.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Points() As Point2DR()
        Get
            Return _points
        End Get
        Set(ByVal value As Point2DR())
            _points = value
        End Set
    End Property

    Public Sub New(ByVal points() As Point2DR)
        _points = points
    End Sub

    Public Overloads Shared Function Area(ByVal points() As Point2DR) As Double

        Dim retVal As Double = 0

        ' The last point joins the first. Products stay in Double here. An empty array gives 0.
        For i As Integer = points.GetLowerBound(0) To points.GetUpperBound(0)
            Dim j As Integer = (i + 1) Mod points.Length
            retVal += (points(i).X * points(j).Y) - (points(j).X * points(i).Y)
        Next

        retVal *= 0.5

        Return retVal

    End Function

    Public Overloads Function Area() As Double
        Return Area(Me.Points)
    End Function

    Public Overloads Function ToPoints2DR() As Point2DR()
        Return Me.Points
    End Function

End Structure
