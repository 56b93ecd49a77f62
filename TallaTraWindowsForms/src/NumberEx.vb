''' <summary>
''' Orientation and placement choices for numbers.
''' </summary>
Public Enum NumberOrientation
	NumberOrientationHorizontal
	NumberOrientationVertical
End Enum

''' <summary>
''' Nine positions in row order, so value = row*3 + column, e.g. MiddleRight = 1*3 + 2 = 5.
''' </summary>
Public Enum NumberPosition
	NumberPositionTopLeft
	NumberPositionTopCentre
	NumberPositionTopRight
	NumberPositionMiddleLeft
	NumberPositionMiddleCentre
	NumberPositionMiddleRight
	NumberPositionBottomLeft
	NumberPositionBottomCentre
	NumberPositionBottomRight
End Enum
