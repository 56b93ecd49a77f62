''' <summary>
''' This is a value type. Assigning a line or passing it ByVal copies both points, so changing the
''' copy leaves the original alone.
''' </summary>
Public Structure Line2DR
#Region "Fields"
    ''' <summary>Starting point.</summary>
    Private _startPoint As Point2DR
    ''' <summary>Ending point.</summary>
    Private _endPoint As Point2DR
#End Region

#Region "Properties"
    ''' <summary>Starting point.</summary>
    Public Property StartPoint() As Point2DR
        Get
            Return _startPoint
        End Get
        Set(ByVal value As Point2DR)
            _startPoint = value
        End Set
    End Property

    ''' <summary>Ending point.</summary>
    Public Property EndPoint() As Point2DR
        Get
            Return _endPoint
        End Get
        Set(ByVal value As Point2DR)
            _endPoint = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR)
        _startPoint = startPoint
        _endPoint = endPoint
    End Sub


    ''' <summary>Find the canvas angle (whole degree) formed between two points.</summary>
    Public Shared Function Angle(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR) As Integer
        ' Atan2 measures from the positive x axis toward positive y and gives -180 to 180. For
        ' example, (0,0) to (0,10) gives 90, and two equal points give 0.
        Dim rX As Double = (endPoint.X - startPoint.X)   'real length of x coordinate change
        Dim rY As Double = (endPoint.Y - startPoint.Y)
        ' CInt rounds half to even, so 44.5 becomes 44 and 45.5 becomes 46.
        Return CInt(Math.Atan2(rY, rX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR)
    End Function
    ''' <summary>Find the canvas angle between two points of this line.</summary>
    Public Function Angle() As Integer
        ' Same result as the shared form applied to this line's two points.
        Return Angle(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the canvas angle (float degree) formed between two points.</summary>
    Public Shared Function AngleF(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR) As Single
        Dim rX As Double = (endPoint.X - startPoint.X)   'real length of x coordinate change
        Dim rY As Double = (endPoint.Y - startPoint.Y)
        ' The degree value is narrowed to Single, which keeps about seven significant digits.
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
        ' No rounding here, so the full Double range of -180 to 180 is returned.
        Return Math.Atan2(rY, rX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function
    ''' <summary>Find the canvas angle between two points of this line.</summary>
    Public Function AngleR() As Double
        Return AngleR(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the whole length of the line formed between two points.</summary>
    Public Shared Function Length(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR) As Integer
        ' Squaring drops the sign of each change, so swapping start and end gives the same length;
        ' (0,0) to (3,4) gives 5.
        Dim rX As Double = endPoint.X - startPoint.X    'real length of x coordinate change
        Dim rY As Double = endPoint.Y - startPoint.Y    'real length of y coordinate change
        ' CInt rounds to the nearest whole length, half to even, and throws OverflowException past
        ' Integer range.
        Return CInt(Math.Sqrt(Math.Pow(Math.Abs(rX), 2) + Math.Pow(Math.Abs(rY), 2)))    'use pythagoras to find the length
    End Function
    ''' <summary>Find the whole length of this line.</summary>
    Public Function Length() As Integer
        Return Length(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the real length of the line formed between two points.</summary>
    Public Shared Function LengthF(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR) As Single
        Dim rX As Double = endPoint.X - startPoint.X    'real length of x coordinate change
        Dim rY As Double = endPoint.Y - startPoint.Y    'real length of y coordinate change
        ' Narrowing to Single can lose digits on long lines.
        Return CSng(Math.Sqrt(Math.Pow(Math.Abs(rX), 2) + Math.Pow(Math.Abs(rY), 2)))    'use pythagoras to find the length
    End Function
    ''' <summary>Find the real length of this line.</summary>
    Public Function LengthF() As Single
        Return LengthF(_startPoint, _endPoint)
    End Function

    ''' <summary>Find the real length of the line formed between two points.</summary>
    Public Shared Function LengthR(ByVal startPoint As Point2DR, ByVal endPoint As Point2DR) As Double
        Dim rX As Double = endPoint.X - startPoint.X    'real length of x coordinate change
        Dim rY As Double = endPoint.Y - startPoint.Y    'real length of y coordinate change
        Return Math.Sqrt(Math.Pow(Math.Abs(rX), 2) + Math.Pow(Math.Abs(rY), 2))    'use pythagoras to find the length
    End Function
    ''' <summary>Find the real length of this line.</summary>
    Public Function LengthR() As Double
        Return LengthR(_startPoint, _endPoint)
    End Function
End Structure
