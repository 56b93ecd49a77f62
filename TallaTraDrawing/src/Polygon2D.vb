Imports System.Drawing

Public Structure Polygon2D

    ''' <summary>
    ''' Copies of the structure share this array, and ToPoints returns it rather than a copy.
    ''' </summary>
    Private _points() As Point

    ''' <summary>
    ''' These coordinates are assumed to be in the coordinate system of the Drawing module.
    ''' If you want these coordinates to be relative to a plan then you have to provide a display object that has on it the plan in relative coordinates.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Points() As Point()
        Get
            Return _points
        End Get
        Set(ByVal value As Point())
            _points = value
        End Set
    End Property


    Public Sub New(ByVal points() As Point)
        _points = points
    End Sub

    Public Overloads Shared Function Area(ByVal points() As Point) As Double

        Dim retVal As Double = 0

        ' The last point joins the first, so a repeated first point adds nothing. Each product is
        ' Integer arithmetic. An empty array gives 0.
        For i As Integer = points.GetLowerBound(0) To points.GetUpperBound(0)
            Dim j As Integer = (i + 1) Mod points.Length
            retVal += (points(i).X * points(j).Y) - (points(j).X * points(i).Y)
        Next

        ' Example: (0,0),(10,0),(10,10),(0,10) sums to 200, giving area 100. Reversing the
        ' order gives -100.
        retVal *= 0.5

        Return retVal

    End Function

    Public Overloads Function Area() As Double
        Return Area(Me.Points)
    End Function

    Public Overloads Function ToPoints() As Point()
        Return Me.Points
    End Function

End Structure
