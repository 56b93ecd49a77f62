''' <summary>
''' Four scroll directions; Up is 0, the default value.
''' </summary>
Public Enum ScrollDirection
	ScrollDirectionUp
	ScrollDirectionDown
	ScrollDirectionLeft
	ScrollDirectionRight
End Enum
