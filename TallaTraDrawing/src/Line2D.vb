' Represents a segment between two integer Points and measures its direction and length. Each
' measure is a shared function taking two endpoints, plus an instance overload that passes
' StartPoint and EndPoint to it. Each comes in three result types: Integer (rounded), Single and
' Double. Angles come from Math.Atan2 of the endpoint differences, scaled by
' RADIANS_TO_DEGREE_CONVERSION_FACTOR. Lengths are the Euclidean distance between the endpoints.
Imports System.Drawing

Public Structure Line2D

    Private _startPoint As Point
    Private _endPoint As Point

    Public Property StartPoint() As Point
        Get
            Return _startPoint
        End Get
        Set(ByVal value As Point)
            _startPoint = value
        End Set
    End Property

    Public Property EndPoint() As Point
        Get
            Return _endPoint
        End Get
        Set(ByVal value As Point)
            _endPoint = value
        End Set
    End Property

    Public Sub New(ByVal startPoint As Point, ByVal endPoint As Point)
        _startPoint = startPoint
        _endPoint = endPoint
    End Sub

    Public Overloads Shared Function Angle(ByVal startPoint As Point, ByVal endPoint As Point) As Integer
        Dim XLength As Single
        Dim YLength As Single

        ' The integer differences are held as Single before Atan2, and dy is passed first. So
        ' (0,0) to (10,0) gives 0 and (0,0) to (0,10) gives pi/2 before scaling. Atan2 keeps the
        ' unscaled result within -pi to pi.
        XLength = endPoint.X - startPoint.X
        YLength = endPoint.Y - startPoint.Y

        ' CInt rounds the scaled value to the nearest whole number, with halves going to the even
        ' one.
        Return CInt(System.Math.Atan2(YLength, XLength) * RADIANS_TO_DEGREE_CONVERSION_FACTOR)
    End Function

    Public Overloads Function Angle() As Integer
        Return Angle(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AngleF(ByVal startPoint As Point, ByVal endPoint As Point) As Single
        Dim XLength As Single
        Dim YLength As Single

        XLength = endPoint.X - startPoint.X
        YLength = endPoint.Y - startPoint.Y

        Return CSng(System.Math.Atan2(YLength, XLength) * RADIANS_TO_DEGREE_CONVERSION_FACTOR)
    End Function

    Public Overloads Function AngleF() As Single
        Return AngleF(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AngleR(ByVal startPoint As Point, ByVal endPoint As Point) As Double
        Dim XLength As Single
        Dim YLength As Single

        XLength = endPoint.X - startPoint.X
        YLength = endPoint.Y - startPoint.Y

        ' This is the same calculation as AngleF, but the scaled Double is returned without
        ' narrowing.
        Return System.Math.Atan2(YLength, XLength) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function

    Public Overloads Function AngleR() As Double
        Return AngleR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function Length(ByVal startPoint As Point, ByVal endPoint As Point) As Integer
        ' Squares the axis differences, adds them and takes the square root, so (0,0) to (3,4)
        ' gives 5. CInt rounds any fraction, so (0,0) to (1,1) gives 1.
        Return CInt(Math.Sqrt(Math.Pow(CDbl(System.Math.Abs(endPoint.X - startPoint.X)), CDbl(2)) + _
        Math.Pow(CDbl(System.Math.Abs(endPoint.Y - startPoint.Y)), CDbl(2))))
    End Function

    Public Overloads Function Length() As Integer
        Return Length(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function LengthF(ByVal startPoint As Point, ByVal endPoint As Point) As Single
        Return CSng(Math.Sqrt(Math.Pow(CDbl(System.Math.Abs(endPoint.X - startPoint.X)), CDbl(2)) + _
        Math.Pow(CDbl(System.Math.Abs(endPoint.Y - startPoint.Y)), CDbl(2))))
    End Function

    Public Overloads Function LengthF() As Single
        Return LengthF(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function LengthR(ByVal startPoint As Point, ByVal endPoint As Point) As Double
        Return Math.Sqrt(Math.Pow(CDbl(System.Math.Abs(endPoint.X - startPoint.X)), CDbl(2)) + _
        Math.Pow(CDbl(System.Math.Abs(endPoint.Y - startPoint.Y)), CDbl(2)))
    End Function

    Public Overloads Function LengthR() As Double
        Return LengthR(Me.StartPoint, Me.EndPoint)
    End Function

End Structure
