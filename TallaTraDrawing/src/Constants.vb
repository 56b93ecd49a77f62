''' <summary>
''' Holds shared factors for converting angles between radians and degrees.
''' </summary>
Public Module Constants
    ''' <summary>
    ''' Multiply radians by this; for example, pi/2 radians gives 90 degrees.
    ''' </summary>
    Public Const RADIANS_TO_DEGREE_CONVERSION_FACTOR As Double = 180.0 / Math.PI
    Public Const DEGREE_TO_RADIANS_CONVERSION_FACTOR As Double = Math.PI / 180.0
End Module
