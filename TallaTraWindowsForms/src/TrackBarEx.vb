''' <summary>
''' Where increments sit, ordered start, middle, end; TopOrLeft is the default.
''' </summary>
Public Enum IncrementPosition
	IncrementPositionTopOrLeft
	IncrementPositionMiddle
	IncrementPositionBottomOrRight
End Enum

Public Enum TrackerPosition
	TrackerPositionTopOrLeft
	TrackerPositionMiddle
	TrackerPositionRightOrBottom
End Enum
