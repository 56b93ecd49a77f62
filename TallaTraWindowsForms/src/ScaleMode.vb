''' <summary>
''' Units for measurement; Points is 0, the default value.
''' </summary>
Public Enum ScaleMode
	ScaleModePoints
	ScaleModePixels
	ScaleModeInches
	ScaleModeCentimetres
	ScaleModeCustom
End Enum
