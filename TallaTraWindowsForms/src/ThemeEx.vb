''' <summary>
''' Values start at 1 to match the theme push-button states, so a zero field matches no named state.
''' </summary>
Public Enum ThemeButtonState
	PBS_NORMAL = 1
	PBS_HOT = 2
	PBS_PRESSED = 3
	PBS_DISABLED = 4
	PBS_DEFAULTED = 5
End Enum

''' <summary>
''' The declaration order fixes the values, counting from 0 upward.
''' </summary>
Public Enum ThemeColors
	TMT_SCROLLBAR
	TMT_BACKGROUND
	TMT_ACTIVECAPTION
	TMT_INACTIVECAPTION
	TMT_MENU
	TMT_WINDOW
	TMT_WINDOWFRAME
	TMT_MENUTEXT
	TMT_WINDOWTEXT
	TMT_CAPTIONTEXT
	TMT_ACTIVEBORDER
	TMT_INACTIVEBORDER
	TMT_APPWORKSPACE
	TMT_HIGHLIGHT
	TMT_HIGHLIGHTTEXT
	TMT_BTNFACE
	TMT_BTNSHADOW
	TMT_GRAYTEXT
	TMT_BTNTEXT
	TMT_INACTIVECAPTIONTEXT
	TMT_BTNHIGHLIGHT
	TMT_DKSHADOW3D
	TMT_LIGHT3D
	TMT_INFOTEXT
	TMT_INFOBK
	TMT_BUTTONALTERNATEFACE
	TMT_HOTTRACKING
	TMT_GRADIENTACTIVECAPTION
	TMT_GRADIENTINACTIVECAPTION
	TMT_MENUHILIGHT
	TMT_MENUBAR
End Enum

''' <summary>
''' Values match the theme edit-text states.
''' </summary>
Public Enum ThemeEditState
	ETS_FOCUSED = 5
End Enum

''' <summary>
''' Values match the theme scroll-bar arrow-button states.
''' </summary>
Public Enum ThemeScrollButton
	ABS_DOWNNORMAL = 5
	ABS_DOWNPRESSED = 7
	ABS_LEFTNORMAL = 9
	ABS_LEFTPRESSED = 11
End Enum
