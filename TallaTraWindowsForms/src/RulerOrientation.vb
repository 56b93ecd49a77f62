''' <summary>
''' Ruler direction; Horizontal is 0, the default value.
''' </summary>
Public Enum RulerOrientation
	RulerOrientationHorizontal
	RulerOrientationVertical
End Enum
