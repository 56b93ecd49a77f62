''' <summary>
''' Segment between two model points. Each measure has a shared form and an instance form that uses
''' StartPoint and EndPoint.
''' </summary>
Public Structure Line3DR

    ''' <summary>
    ''' Every displacement subtracts this start from _endPoint, so which point is stored here fixes
    ''' the sign of each signed measure.
    ''' </summary>
    Private _startPoint As Point3DR
    ''' <summary>
    ''' Nothing ties this to _startPoint, so both may be equal; then every displacement is 0 and
    ''' each ratio-based slope divides 0 by 0.
    ''' </summary>
    Private _endPoint As Point3DR

    ''' <summary>
    ''' Stores both points as given with no check. The parameterless form a Structure always has
    ''' leaves both fields at Point3DR's default value.
    ''' </summary>
    Public Sub New(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR)
        _startPoint = startPoint
        _endPoint = endPoint
    End Sub

    ''' <summary>
    ''' Setting the start leaves the end alone. The instance measures read these properties on every
    ''' call, so later results follow the new value and nothing is cached.
    ''' </summary>
    Public Property StartPoint() As Point3DR
        Get
            Return _startPoint
        End Get
        Set(ByVal value As Point3DR)
            _startPoint = value
        End Set
    End Property

    Public Property EndPoint() As Point3DR
        Get
            Return _endPoint
        End Get
        Set(ByVal value As Point3DR)
            _endPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning the Double distance to Integer rounds to nearest with ties to even. (0,0,0) to
    ''' (3,4,0) gives 5, while a distance of 2.5 gives 2. LengthR keeps the fraction.
    ''' </summary>
    Public Overloads Shared Function Length(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Integer
        ' Declared Integer, so the Double from Math.Sqrt is converted on assignment. A distance
        ' beyond the Integer range makes that conversion throw OverflowException instead of
        ' wrapping.
        Dim retVal As Integer
        ' Taking Abs before squaring does not change the result.
        retVal = Math.Sqrt((Math.Pow(Math.Abs(endPoint.X - startPoint.X), 2)) + (Math.Pow(Math.Abs(endPoint.Y - startPoint.Y), 2)) + (Math.Pow(Math.Abs(endPoint.Z - startPoint.Z), 2)))
        Return retVal
    End Function

    Public Overloads Function Length() As Integer
        ' Passes the current properties to the shared form. Each instance member below follows the
        ' same pattern, so changing a shared formula changes both forms.
        Return Length(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' The same distance narrowed to Single, which keeps about seven significant digits.
    ''' </summary>
    Public Overloads Shared Function LengthF(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Single
        Dim retval As Single
        ' The squares and the root stay Double, and only the final CSng loses digits: (0,0,0) to
        ' (1,1,1) gives about 1.732.
        retval = CSng(Math.Sqrt((Math.Pow(Math.Abs(endPoint.X - startPoint.X), 2)) + (Math.Pow(Math.Abs(endPoint.Y - startPoint.Y), 2)) + (Math.Pow(Math.Abs(endPoint.Z - startPoint.Z), 2))))
        Return retval
    End Function

    Public Overloads Function LengthF() As Single
        Return LengthF(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function LengthR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Full Double result with no rounding: (0,0,0) to (1,2,2) gives 3, and a zero-length
        ' segment gives 0.
        retVal = Math.Sqrt((Math.Pow(Math.Abs(endPoint.X - startPoint.X), 2)) + (Math.Pow(Math.Abs(endPoint.Y - startPoint.Y), 2)) + (Math.Pow(Math.Abs(endPoint.Z - startPoint.Z), 2)))
        Return retVal
    End Function

    Public Overloads Function LengthR() As Double
        Return LengthR(Me.StartPoint, Me.EndPoint)
    End Function


    ''' <summary>
    ''' Signed: positive when EndPoint lies further along X than StartPoint.
    ''' </summary>
    Public Overloads Shared Function XDisplacementR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' End minus start: a start X of 5 and an end X of 2 give -3. Swapping the points flips the
        ' sign.
        retVal = endPoint.X - startPoint.X
        Return retVal
    End Function

    Public Overloads Function XDisplacementR() As Double
        Return XDisplacementR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AbsXDisplacementR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Builds on XDisplacementR, so the -3 above becomes 3. Every Abs slope that uses X
        ' inherits any change made to the signed form.
        retVal = Math.Abs(XDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsXDisplacementR() As Double
        Return AbsXDisplacementR(Me.StartPoint, Me.EndPoint)
    End Function


    Public Overloads Shared Function YDisplacementR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Same end-minus-start order as X: a start Y of 1 and an end Y of 4 give 3.
        retVal = endPoint.Y - startPoint.Y
        Return retVal
    End Function

    Public Overloads Function YDisplacementR() As Double
        Return YDisplacementR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AbsYDisplacementR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Always 0 or more, which is what confines the Abs slopes to 0 to pi/2.
        retVal = Math.Abs(YDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsYDisplacementR() As Double
        Return AbsYDisplacementR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function ZDisplacementR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' A start Z of 2 and an end Z of -1 give -3. The XZ and YZ slopes take their rise from
        ' this value.
        retVal = endPoint.Z - startPoint.Z
        Return retVal
    End Function

    Public Overloads Function ZDisplacementR() As Double
        Return ZDisplacementR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AbsZDisplacementR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Feeds the numerator of AbsXZSlope and AbsYZSlope.
        retVal = Math.Abs(ZDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsZDisplacementR() As Double
        Return AbsZDisplacementR(Me.StartPoint, Me.EndPoint)
    End Function


    ''' <summary>
    ''' Angle from the Y axis, atan(dX/dY). Atan rather than Atan2 keeps the result in -pi/2 to
    ''' pi/2, so opposite directions give the same value. dY 0 gives ±pi/2, and NaN when dX is also
    ''' 0. Example: dX 3 and dY 4 give about 0.6435.
    ''' </summary>
    Public Overloads Shared Function YXSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Both displacements are Double, so a zero dY yields Infinity or NaN rather than an
        ' exception. The sign survives: a dX of -3 and a dY of 4 give about -0.6435.
        retVal = Math.Atan(XDisplacementR(startPoint, endPoint) / YDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function YXSlope_radiansR() As Double
        Return YXSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' Example: dX 3 and dY 4 give about 36.87 degrees.
    ''' </summary>
    Public Overloads Shared Function YXSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = YXSlope_radiansR(startPoint, endPoint)
        ' Only scales the radian result by the shared factor. A NaN from YXSlope_radiansR passes
        ' through as NaN, and ±pi/2 becomes ±90.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function

    Public Overloads Function YXSlope_degreesR() As Double
        Return YXSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function


    ''' <summary>
    ''' Absolute displacements keep the result in 0 to pi/2, so only steepness remains. dY 0 gives
    ''' pi/2, and a zero-length segment gives NaN.
    ''' </summary>
    Public Overloads Shared Function AbsYXSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Both inputs are non-negative, so a dX of -3 with a dY of -4 gives the same 0.6435 as 3
        ' with 4.
        retVal = Math.Atan(AbsXDisplacementR(startPoint, endPoint) / AbsYDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsYXSlope_radiansR() As Double
        Return AbsYXSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function


    Public Overloads Shared Function AbsYXSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = AbsYXSlope_radiansR(startPoint, endPoint)
        ' Result lies in 0 to 90, or NaN for a zero-length segment.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function

    Public Overloads Function AbsYXSlope_degreesR() As Double
        Return AbsYXSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function


    ''' <summary>
    ''' Rise in Z over run in X, atan(dZ/dX). dX 0 gives ±pi/2, or NaN when dZ is also 0. Example:
    ''' dX 4 and dZ 3 give about 0.6435.
    ''' </summary>
    Public Overloads Shared Function XZSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' Swapping start and end negates both dZ and dX, so the ratio and the result stay the
        ' same. A dX of -4 and a dZ of 3 give about -0.6435.
        retVal = Math.Atan(ZDisplacementR(startPoint, endPoint) / XDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function XZSlope_radiansR() As Double
        Return XZSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function XZSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = XZSlope_radiansR(startPoint, endPoint)
        ' Same conversion as the other degree forms, so a dX of 4 and a dZ of 3 give about 36.87.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function

    Public Overloads Function XZSlope_degreesR() As Double
        Return XZSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' Range 0 to pi/2, with direction dropped.
    ''' </summary>
    Public Overloads Shared Function AbsXZSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' A dX of 0 with a non-zero dZ gives pi/2, and a segment flat in both X and Z gives NaN.
        retVal = Math.Atan(AbsZDisplacementR(startPoint, endPoint) / AbsXDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsXZSlope_radiansR() As Double
        Return AbsXZSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AbsXZSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = AbsXZSlope_radiansR(startPoint, endPoint)
        ' Result lies in 0 to 90 when dX or dZ is non-zero.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function

    Public Overloads Function AbsXZSlope_degreesR() As Double
        Return AbsXZSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' Rise in Z over run in Y, atan(dZ/dY). It follows the same zero and range rules as XZSlope.
    ''' </summary>
    Public Overloads Shared Function YZSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' A dY of 4 and a dZ of -3 give about -0.6435. A dY of 0 makes the division give Infinity
        ' or NaN without throwing.
        retVal = Math.Atan(ZDisplacementR(startPoint, endPoint) / YDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function YZSlope_radiansR() As Double
        Return YZSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function YZSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = YZSlope_radiansR(startPoint, endPoint)
        ' Inherits NaN and ±pi/2 from YZSlope_radiansR and scales them like the other degree
        ' forms.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function


    Public Overloads Function YZSlope_degreesR() As Double
        Return YZSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' Range 0 to pi/2. dY 0 gives pi/2.
    ''' </summary>
    Public Overloads Shared Function AbsYZSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' The divisor is AbsYDisplacementR, so only a zero dY pushes the ratio to Infinity, or to
        ' NaN when dZ is also 0.
        retVal = Math.Atan(AbsZDisplacementR(startPoint, endPoint) / AbsYDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsYZSlope_radiansR() As Double
        Return AbsYZSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AbsYZSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = AbsYZSlope_radiansR(startPoint, endPoint)
        ' A dY of 4 and a dZ of 3 give about 36.87.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function


    Public Overloads Function AbsYZSlope_degreesR() As Double
        Return AbsYZSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' atan(dY/dX), the complement of YXSlope when both displacements are positive. dX 3 and dY 4
    ''' give about 53.13 degrees, against 36.87.
    ''' </summary>
    Public Overloads Shared Function XYSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' The ratio is the reciprocal of YXSlope's, so a dX of -3 and a dY of 4 give about
        ' -0.9273. A dX of 0 gives ±pi/2, or NaN when dY is also 0.
        retVal = Math.Atan(YDisplacementR(startPoint, endPoint) / XDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function XYSlope_radiansR() As Double
        Return XYSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function XYSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = XYSlope_radiansR(startPoint, endPoint)
        ' A dX of 3 and a dY of 4 give about 53.13, as the summary states; a negative dX flips the
        ' sign to about -53.13.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function

    Public Overloads Function XYSlope_degreesR() As Double
        Return XYSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function

    ''' <summary>
    ''' Range 0 to pi/2. dX 0 gives pi/2.
    ''' </summary>
    Public Overloads Shared Function AbsXYSlope_radiansR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        ' With both values absolute, this result and AbsYXSlope_radiansR add up to pi/2 whenever
        ' dX and dY are not both 0.
        retVal = Math.Atan(AbsYDisplacementR(startPoint, endPoint) / AbsXDisplacementR(startPoint, endPoint))
        Return retVal
    End Function

    Public Overloads Function AbsXYSlope_radiansR() As Double
        Return AbsXYSlope_radiansR(Me.StartPoint, Me.EndPoint)
    End Function

    Public Overloads Shared Function AbsXYSlope_degreesR(ByVal startPoint As Point3DR, ByVal endPoint As Point3DR) As Double
        Dim retVal As Double
        Dim radVal As Double
        radVal = AbsXYSlope_radiansR(startPoint, endPoint)
        ' Result lies in 0 to 90, and NaN for a segment with no X or Y movement.
        retVal = radVal * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        Return retVal
    End Function

    Public Overloads Function AbsXYSlope_degreesR() As Double
        Return AbsXYSlope_degreesR(Me.StartPoint, Me.EndPoint)
    End Function

End Structure
