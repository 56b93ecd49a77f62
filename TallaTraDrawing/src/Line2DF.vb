Imports System.Drawing


''' <summary>
''' Same line model over System.Drawing PointF, adding rise, slope and intersection.
''' </summary>
Public Structure Line2DF
#Region "Fields"
    ''' <summary>Starting point.</summary>
    Private _startPoint As PointF
    ''' <summary>Ending point.</summary>
    Private _endPoint As PointF
#End Region

#Region "Properties"
    ''' <summary>Starting point.</summary>
    Public Property StartPoint() As PointF
        Get
            Return _startPoint
        End Get
        Set(ByVal value As PointF)
            _startPoint = value
        End Set
    End Property

    ''' <summary>Ending point.</summary>
    Public Property EndPoint() As PointF
        Get
            Return _endPoint
        End Get
        Set(ByVal value As PointF)
            _endPoint = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal startPoint As PointF, ByVal endPoint As PointF)
        _startPoint = startPoint
        _endPoint = endPoint
    End Sub


    ''' <summary>
    ''' Vertical change without sign, so the rise is never negative whichever end is lower.
    ''' </summary>
    Public Shared Function RiseHeightR(ByVal startPoint As PointF, ByVal endPoint As PointF) As Double
        Return Math.Abs(endPoint.Y - startPoint.Y)
    End Function
    Public Shared Function RiseLengthR(ByVal startPoint As PointF, ByVal endPoint As PointF) As Double
        Return Math.Abs(endPoint.X - startPoint.X)
    End Function
    ''' <summary>
    ''' Both parts are absolute, so the slope lies from 0 to pi/2 and ignores direction. (0,0) to
    ''' (4,4) and (0,0) to (4,-4) both give 45 degrees.
    ''' </summary>
    Public Shared Function Slope_radiansR(ByVal startPoint As PointF, ByVal endPoint As PointF) As Double
        ' A vertical line divides by zero, giving infinity and so pi/2; equal points give 0/0,
        ' which is NaN.
        Return Math.Atan(RiseHeightR(startPoint, endPoint) / RiseLengthR(startPoint, endPoint))
    End Function
    Public Shared Function Slope_degreesR(ByVal startPoint As PointF, ByVal endPoint As PointF) As Double
        Return Slope_radiansR(startPoint, endPoint) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function


    ''' <summary>Find the canvas angle (whole degree) formed between two points.</summary>
    Public Shared Function Angle(ByVal startPoint As PointF, ByVal endPoint As PointF) As Integer
        ' Unlike the slope, this keeps the sign of both changes and so covers the whole circle.
        Dim rX As Double = (endPoint.X - startPoint.X)   'real length of x coordinate change
        Dim rY As Double = (endPoint.Y - startPoint.Y)
        Return CInt(Math.Atan2(rY, rX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR)
    End Function
    ''' <summary>Find the canvas angle between two points of this line.</summary>
    Public Function Angle() As Integer
        Return Angle(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the canvas angle (float degree) formed between two points.</summary>
    Public Shared Function AngleF(ByVal startPoint As PointF, ByVal endPoint As PointF) As Single
        Dim rX As Double = (endPoint.X - startPoint.X)   'real length of x coordinate change
        Dim rY As Double = (endPoint.Y - startPoint.Y)
        Return CSng(Math.Atan2(rY, rX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR)
    End Function
    ''' <summary>Find the canvas angle between two points of this line.</summary>
    Public Function AngleF() As Single
        Return AngleF(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the canvas angle (float degree) formed between two points.</summary>
    Public Shared Function AngleR(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR) As Double
        Dim rX As Double = (endPoint.X - startPoint.X)   'real length of x coordinate change
        Dim rY As Double = (endPoint.Y - startPoint.Y)
        Return Math.Atan2(rY, rX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function

    ''' <summary>Find the canvas angle (float degree) formed between two points.</summary>
    Public Shared Function AngleR(ByVal startPoint As PointF, ByVal endPoint As PointF) As Double
        Dim rX As Double = (endPoint.X - startPoint.X)   'real length of x coordinate change
        Dim rY As Double = (endPoint.Y - startPoint.Y)
        Return Math.Atan2(rY, rX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function
    ''' <summary>Find the canvas angle between two points of this line.</summary>
    Public Function AngleR() As Double
        ' The fields are PointF, so this calls the PointF overload.
        Return AngleR(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the whole length of the line formed between two points.</summary>
    Public Shared Function Length(ByVal startPoint As PointF, ByVal endPoint As PointF) As Integer
        ' The difference is taken in Single and only then widened to Double.
        Dim rX As Double = endPoint.X - startPoint.X    'real length of x coordinate change
        Dim rY As Double = endPoint.Y - startPoint.Y    'real length of y coordinate change
        Return CInt(Math.Sqrt(Math.Pow(Math.Abs(rX), 2) + Math.Pow(Math.Abs(rY), 2)))    'use pythagoras to find the length
    End Function
    ''' <summary>Find the whole length of this line.</summary>
    Public Function Length() As Integer
        Return Length(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the real length of the line formed between two points.</summary>
    Public Shared Function LengthF(ByVal startPoint As PointF, ByVal endPoint As PointF) As Single
        Dim rX As Double = endPoint.X - startPoint.X    'real length of x coordinate change
        Dim rY As Double = endPoint.Y - startPoint.Y    'real length of y coordinate change
        Return CSng(Math.Sqrt(Math.Pow(Math.Abs(rX), 2) + Math.Pow(Math.Abs(rY), 2)))    'use pythagoras to find the length
    End Function
    ''' <summary>Find the real length of this line.</summary>
    Public Function LengthF() As Single
        Return LengthF(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the real length of the line formed between two points.</summary>
    Public Shared Function LengthR(ByVal startPoint As PointF, ByVal endPoint As PointF) As Double
        Dim rX As Double = endPoint.X - startPoint.X    'real length of x coordinate change
        Dim rY As Double = endPoint.Y - startPoint.Y    'real length of y coordinate change
        Return Math.Sqrt(Math.Pow(Math.Abs(rX), 2) + Math.Pow(Math.Abs(rY), 2))    'use pythagoras to find the length
    End Function
    ''' <summary>Find the real length of this line.</summary>
    Public Function LengthR() As Double
        Return LengthR(_startPoint, _endPoint)
    End Function


    ''' <summary>Find the intersecting point of two lines.</summary>
    Public Function Intersect(ByVal line As Line2DF) As PointF
        ' These are copies of both structures; the math only reads them.
        Dim p1 As Line2DF = Me  'line 1
        Dim p2 As Line2DF = line  'line 2
        Dim intersectPoint As New PointF

        ' Each line is written as a x + b y + c = 0 through its two points, so the result is where
        ' the infinite lines cross and may lie outside either segment.
        Dim a As Single = p1.EndPoint.Y - p1.StartPoint.Y
        Dim b As Single = p1.StartPoint.X - p1.EndPoint.X
        Dim c As Single = p1.EndPoint.X * p1.StartPoint.Y - p1.StartPoint.X * p1.EndPoint.Y

        Dim d As Single = p2.EndPoint.Y - p2.StartPoint.Y
        Dim e As Single = p2.StartPoint.X - p2.EndPoint.X
        Dim f As Single = p2.EndPoint.X * p2.StartPoint.Y - p2.StartPoint.X * p2.EndPoint.Y

        ' Zero when the lines are parallel or coincide, or when a line's two points are equal.
        Dim aebd As Single = (a * e - b * d) 'denominator

        ' This is an exact comparison in Single, so nearly parallel lines pass and give very
        ' distant points.
        If (aebd = 0) Then   'prevent denominator = 0
            ' Nothing on a structure is the default PointF, so this returns (0,0), the same value
            ' as a real crossing at the origin.
            Return Nothing     'get out
        End If

        ' Cramer's rule. For example, (0,0)-(2,2) with (0,2)-(2,0) gives a=2, b=-2, c=0, d=-2,
        ' e=-2, f=4, denominator -8, so x = -8/-8 = 1 and y = -8/-8 = 1.
        intersectPoint.X = (b * f - c * e) / aebd     'calculate intersection point x
        intersectPoint.Y = (c * d - a * f) / aebd   'calculate intersection point y

        Return intersectPoint

    End Function
End Structure
