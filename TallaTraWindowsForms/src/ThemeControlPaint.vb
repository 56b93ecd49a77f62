''' <summary>
''' Paints edit boxes, push buttons and scroll arrow buttons in the current visual style through
''' uxtheme, falling back to classic ControlPaint or plain GDI+ drawing. Each public Draw method
''' maps its state to a theme state and calls DrawTheme. DrawTheme opens theme data for the
''' control's window and class, draws the background and optionally the text onto the Graphics'
''' device context, and returns False when no theme data opens. That False is the only trigger for
''' the fallback. The module also holds the P/Invoke declarations, flag constants and RECT/SIZEAPI
''' structures these calls share.
''' </summary>
Public Module ThemeControlPaint


#Region "GDI32"
    ''' <summary>
    ''' Swaps a GDI object into a DC and returns the one it replaced; DrawTheme uses the return
    ''' value to restore the original font before deleting its own.
    ''' </summary>
    Declare Function SelectObject Lib "gdi32" ( _
           ByVal hDC As IntPtr, ByVal hObject As IntPtr) _
           As IntPtr
    ''' <summary>
    ''' Frees a GDI object; used for the font handle from ToHfont and the brush from
    ''' GetThemeSysColorBrush.
    ''' </summary>
    Declare Function DeleteObject Lib "gdi32" ( _
           ByVal hObject As IntPtr) As IntPtr
    ''' <summary>
    ''' With BKMODE_TRANSPARENT, DrawText does not paint a background box over the highlight fill.
    ''' </summary>
    Declare Function SetBkMode Lib "gdi32" ( _
           ByVal hdc As IntPtr, ByVal iBKMode As Integer) _
           As Integer
    Declare Function SetTextColor Lib "gdi32" ( _
           ByVal hdc As IntPtr, ByVal crColor As Integer) _
           As Integer
    Declare Function GetTextColor Lib "gdi32" ( _
           ByVal hdc As IntPtr) As Integer
    Public Const S_OK As Integer = 0
    Public Const HWND_DESKTOP As Integer = 0
    Public Const BKMODE_TRANSPARENT As Integer = 1
    Public Const BKMODE_OPAQUE As Integer = 2

#End Region

#Region "USER32"
    ''' <summary>
    ''' DrawTheme passes ThemeColors.TMT_HIGHLIGHTTEXT as the index and hands the result straight to
    ''' SetTextColor.
    ''' </summary>
    Declare Function GetSysColor Lib "user32" (ByVal index As Integer) As Integer
    ''' <summary>
    ''' RECT is passed ByRef so the native side receives its address.
    ''' </summary>
    Declare Function FillRect Lib "user32" _
           (ByVal hdc As IntPtr, ByRef lprc As RECT, _
           ByVal hbrush As IntPtr) As Integer
    ''' <summary>
    ''' A count of -1 makes the API measure the string itself.
    ''' </summary>
    Declare Function DrawText Lib "user32" _
       (ByVal hdc As IntPtr, _
       ByVal pszText As String, ByVal iCharCount As Integer, _
       ByRef pRect As RECT, ByVal uformat As Integer) As Integer

    ''' <summary>
    ''' These are bit flags combined with Or; TOP and LEFT are zero, the defaults when no alignment
    ''' bit is set. DrawTheme uses WORDBREAK Or SINGLELINE Or VCENTER, which is &amp;H10 Or &amp;H20
    ''' Or &amp;H4 = &amp;H34. VCENTER takes effect only together with SINGLELINE.
    ''' </summary>
    Public Const DT_TOP As Integer = &H0
    Public Const DT_LEFT As Integer = &H0
    Public Const DT_CENTER As Integer = &H1
    Public Const DT_RIGHT As Integer = &H2
    Public Const DT_VCENTER As Integer = &H4
    Public Const DT_BOTTOM As Integer = &H8
    Public Const DT_WORDBREAK As Integer = &H10
    Public Const DT_SINGLELINE As Integer = &H20
    Public Const DT_EXPANDTABS As Integer = &H40
    Public Const DT_TABSTOP As Integer = &H80
    Public Const DT_NOCLIP As Integer = &H100
    Public Const DT_EXTERNALLEADING As Integer = &H200
    Public Const DT_CALCRECT As Integer = &H400
    Public Const DT_NOPREFIX As Integer = &H800
    Public Const DT_INTERNAL As Integer = &H1000
    Public Const DT_EDITCONTROL As Integer = &H2000
    Public Const DT_PATH_ELLIPSIS As Integer = &H4000
    Public Const DT_END_ELLIPSIS As Integer = &H8000
    Public Const DT_MODIFYSTRING As Integer = &H10000
    Public Const DT_RTLREADING As Integer = &H20000
    Public Const DT_WORD_ELLIPSIS As Integer = &H40000
    Public Const DT_NOFULLWIDTHCHARBREAK As Integer = &H80000
    Public Const DT_HIDEPREFIX As Integer = &H100000
    Public Const DT_PREFIXONLY As Integer = &H200000

#End Region

#Region "UXTHEME"

    ''' <summary>
    ''' Class lists passed to OpenThemeData; each Draw method pairs one with its part id.
    ''' </summary>
    Public Const DTT_GRAYED As Integer = &H1
    Public Const UXTHEMEBUTTONCLASS As String = "Button"
    Public Const UXTHEMETOOLBARCLASS As String = "Toolbar"
    Public Const UXTHEMESCROLLBARCLASS As String = "Scrollbar"
    Public Const UXTHEMEEDITCLASS As String = "Edit"

    ''' <summary>
    ''' Part ids within those classes; all are 1, but each means a different part in its own class.
    ''' </summary>
    Public Const TP_BUTTON As Integer = 1
    Public Const BP_PUSHBUTTON As Integer = 1
    Public Const SBP_ARROWBTN As Integer = 1
    Public Const EP_EDITTEXT As Integer = 1

    ''' <summary>
    ''' Generic state values. DrawTheme compares the incoming state id with TS_CHECKED (5) to choose
    ''' the highlighted-edit path.
    ''' </summary>
    Public Const TS_MIN As Integer = 0  ' // Set Part/State to their minimum values
    Public Const TS_TRUE As Integer = 1  '// Set Part/State to TRUE
    Public Const TS_DRAW As Integer = 2  '// Set Part/State to values to draw this item
    Public Const TS_NORMAL As Integer = 1  ' ; // normal state
    Public Const TS_HOT As Integer = 2  ' ; // cursor is over item
    Public Const TS_PRESSED As Integer = 3  ' ; // item is pressed
    Public Const TS_DISABLED As Integer = 4  ' ; // item is disabled
    Public Const TS_CHECKED As Integer = 5  ' ; // item is checked
    Public Const TS_HOTCHECKED As Integer = 6  ' ; // check but hot
    Public Const PBS_DISABLED As Integer = 4

    ''' <summary>
    ''' Field order and Integer width match the Win32 RECT layout, which ByRef marshalling depends
    ''' on. right and bottom are edge coordinates, not width and height.
    ''' </summary>
    Public Structure RECT

        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
        Public Overrides Function ToString() As String
            Return String.Format("({0},{1})-({2},{3})", Me.left, Me.top, Me.right, Me.bottom)
        End Function
    End Structure

    ''' <summary>
    ''' Receives a part size from GetThemePartSize: cx is the width, cy the height.
    ''' </summary>
    Public Structure SIZEAPI
        Public cx As Int32
        Public cy As Int32
        Public Overrides Function ToString() As String
            Return String.Format("{0} x {1}", Me.cx, Me.cy)
        End Function
    End Structure

    ''' <summary>
    ''' Returns IntPtr.Zero when no theme data exists for the class, as when visual styles are off;
    ''' DrawTheme treats that as the cue to fall back. A non-zero handle must be closed with
    ''' CloseThemeData.
    ''' </summary>
    Declare Unicode Function OpenThemeData Lib "uxtheme.dll" Alias "OpenThemeData" _
    (ByVal hWnd As IntPtr, ByVal pszClassList As String) As IntPtr

    Declare Unicode Function CloseThemeData Lib "uxtheme.dll" Alias "CloseThemeData" _
    (ByVal hTheme As IntPtr) As Integer

    ''' <summary>
    ''' The six-argument form. DrawTheme's call matches this one, passing the bounds as both the
    ''' target and the clip rectangle.
    ''' </summary>
    Declare Unicode Function DrawThemeBackground Lib "uxtheme.dll" Alias "DrawThemeBackground" _
    (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, _
    ByVal iStateId As Integer, ByRef pRect As RECT, ByRef pClipRect As RECT) As Integer

    Declare Unicode Function DrawThemeParentBackground Lib "uxtheme.dll" Alias "DrawThemeParentBackground" _
    (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByRef prc As RECT) As Integer

    ''' <summary>
    ''' Fills its last RECT with the inner area of the part.
    ''' </summary>
    Declare Unicode Function GetThemeBackgroundContentRect Lib "uxtheme.dll" Alias "GetThemeBackgroundContentRect" _
    (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, _
    ByVal iStateId As Integer, ByRef pBoundingRect As RECT, ByRef pContentRect As RECT) As Integer

    ''' <summary>
    ''' DrawTheme passes 0 for dwTextFlags2; the text takes the theme's colour for the part and
    ''' state.
    ''' </summary>
    Declare Unicode Function DrawThemeText Lib "uxtheme.dll" Alias "DrawThemeText" _
    (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, ByVal iStateId As Integer, _
    ByVal pszText As String, ByVal iCharCount As Integer, _
   ByVal dwTextFlag As Integer, ByVal dwTextFlags2 As Integer, ByRef pRect As RECT) As Integer


    Declare Unicode Function DrawThemeIcon Lib "uxtheme.dll" Alias "DrawThemeIcon" _
    (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, ByVal iStateId As Integer, _
    ByRef pRect As RECT, _
    ByVal hIml As IntPtr, ByVal iImageIndex As Integer) As Integer

    Declare Unicode Function GetThemePartSize Lib "uxtheme.dll" Alias "GetThemePartSize" _
    (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, ByVal iStateId As Integer, _
    ByRef pRect As RECT, ByVal iSize As Integer, _
    ByRef pSz As SIZEAPI) As Integer


    Declare Unicode Function GetThemeTextExtent Lib "uxtheme.dll" Alias "GetThemeTextExtent" _
        (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, _
        ByVal iStateId As Integer, ByVal pszText As String, _
        ByVal iCharCount As Integer, ByVal dwTextFlags As Integer, _
        ByRef pBoundingRect As RECT, ByRef pExtentRect As RECT) As Integer


    ''' <summary>
    ''' The same entry point under an eight-argument signature. VB picks the overload by argument
    ''' count and types, so this form is used only when uEdge and uFlags are supplied.
    ''' </summary>
    Declare Unicode Function DrawThemeBackground Lib "uxtheme.dll" Alias "DrawThemeBackground" _
        (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, _
        ByVal iPartId As Integer, ByVal iStateId As Integer, _
        ByRef pDestRect As RECT, ByVal uEdge As Integer, _
        ByVal uFlags As Integer, _
        ByRef pContentRect As RECT) As Integer

    ''' <summary>
    ''' DrawTheme deletes the returned brush after FillRect.
    ''' </summary>
    Declare Unicode Function GetThemeSysColorBrush Lib "uxtheme.dll" Alias "GetThemeSysColorBrush" _
        (ByVal hTheme As IntPtr, ByVal iColorId As Integer) As IntPtr
#End Region

    ''' <summary>
    ''' contentRect is a Structure passed ByVal, so the adjustments below stay local. The unthemed
    ''' fallback draws a window-coloured fill, a highlight band when focused, the text, and then a
    ''' WindowFrame border.
    ''' </summary>
    Public Sub DrawEdit(ByVal parentControl As System.Windows.Forms.Control, ByVal gfx As System.Drawing.Graphics, ByVal rect As System.Drawing.Rectangle, ByVal state As ThemeEditState, ByVal text As String, ByVal contentRect As System.Drawing.Rectangle)
        If Not DrawTheme(parentControl, gfx, rect, UXTHEMEEDITCLASS, EP_EDITTEXT, state, True, text, contentRect) Then

            ' Insets by 2 px on every side: (0,0,100,20) becomes (2,2,96,16) as X, Y, Width,
            ' Height.
            contentRect.Height -= 4
            contentRect.Width -= 4
            contentRect.X += 2
            contentRect.Y += 2

            gfx.FillRectangle(SystemBrushes.Window, rect)
            If state = ThemeEditState.ETS_FOCUSED Then
                gfx.FillRectangle(SystemBrushes.Highlight, contentRect)
                ' The text starts 4 px below the highlight band's top.
                gfx.DrawString(text, parentControl.Font, SystemBrushes.HighlightText, New RectangleF(contentRect.X, contentRect.Y + 4, contentRect.Width, contentRect.Height))
            Else

                ' Unfocused text uses a box 1 px larger up and to the left: (2,2,96,16) becomes
                ' (1,1,97,17), still drawn 4 px down.
                contentRect.Height += 1
                contentRect.Width += 1
                contentRect.X -= 1
                contentRect.Y -= 1
                gfx.DrawString(text, parentControl.Font, Brushes.Black, New RectangleF(contentRect.X, contentRect.Y + 4, contentRect.Width, contentRect.Height))
            End If
            ControlPaint.DrawBorder(gfx, rect, System.Drawing.Color.FromKnownColor(KnownColor.WindowFrame), ButtonBorderStyle.Solid)


        End If
    End Sub

    ''' <summary>
    ''' The button text comes from the control's own Text property.
    ''' </summary>
    Public Sub DrawButton( _
        ByVal parentControl As System.Windows.Forms.Control, _
        ByVal gfx As System.Drawing.Graphics, ByVal rect As System.Drawing.Rectangle, _
        ByVal state As ThemeButtonState, ByVal contentRect As System.Drawing.Rectangle)

        ' Starts at the enum default, ButtonState.Normal (0), so any state not listed below draws
        ' as normal.
        Dim oldState As ButtonState

        If Not DrawTheme(parentControl, gfx, rect, UXTHEMEBUTTONCLASS, TP_BUTTON, state, True, parentControl.Text, contentRect) Then
            Select Case state
                ' Classic drawing has no defaulted or hot look: defaulted and disabled both draw
                ' inactive, and hot draws as checked.
                Case ThemeButtonState.PBS_DEFAULTED
                    oldState = ButtonState.Inactive

                Case ThemeButtonState.PBS_DISABLED
                    oldState = ButtonState.Inactive
                Case ThemeButtonState.PBS_HOT
                    oldState = ButtonState.Checked

                Case ThemeButtonState.PBS_NORMAL
                    oldState = ButtonState.Normal

                Case ThemeButtonState.PBS_PRESSED
                    oldState = ButtonState.Pushed
            End Select
            ControlPaint.DrawButton(gfx, rect, oldState)

        End If
    End Sub

    ''' <summary>
    ''' Arrow buttons are drawn without text.
    ''' </summary>
    Public Sub DrawScrollButton( _
        ByVal parentControl As System.Windows.Forms.Control, _
           ByVal gfx As System.Drawing.Graphics, ByVal rect As System.Drawing.Rectangle, _
           ByVal button As ScrollButton, ByVal state As ButtonState, ByVal contentRect As System.Drawing.Rectangle)
        ' Keeps its default of 0 when state matches none of the four values checked, for example a
        ' combination of flags.
        Dim ts As ThemeScrollButton
        ' Normal, Pushed, Inactive and Checked map to the normal, pressed, disabled and hot
        ' themed states, as DrawButton maps hot to Checked.
        Select Case button
            Case ScrollButton.Up

                If state = ButtonState.Normal Then
                    ts = ThemeScrollButton.ABS_UPNORMAL
                End If
                If state = ButtonState.Pushed Then
                    ts = ThemeScrollButton.ABS_UPPRESSED
                End If
                If state = ButtonState.Inactive Then
                    ts = ThemeScrollButton.ABS_UPDISABLED
                End If
                If state = ButtonState.Checked Then
                    ts = ThemeScrollButton.ABS_UPHOT
                End If
            Case ScrollButton.Down

                If state = ButtonState.Normal Then
                    ts = ThemeScrollButton.ABS_DOWNNORMAL
                End If
                If state = ButtonState.Pushed Then
                    ts = ThemeScrollButton.ABS_DOWNPRESSED
                End If
                If state = ButtonState.Inactive Then
                    ts = ThemeScrollButton.ABS_DOWNDISABLED
                End If
                If state = ButtonState.Checked Then
                    ts = ThemeScrollButton.ABS_DOWNHOT
                End If
            Case ScrollButton.Left

                If state = ButtonState.Normal Then
                    ts = ThemeScrollButton.ABS_LEFTNORMAL
                End If
                If state = ButtonState.Pushed Then
                    ts = ThemeScrollButton.ABS_LEFTPRESSED
                End If
                If state = ButtonState.Inactive Then
                    ts = ThemeScrollButton.ABS_LEFTDISABLED
                End If
                If state = ButtonState.Checked Then
                    ts = ThemeScrollButton.ABS_LEFTHOT
                End If
            Case ScrollButton.Right

                If state = ButtonState.Normal Then
                    ts = ThemeScrollButton.ABS_RIGHTNORMAL
                End If
                If state = ButtonState.Pushed Then
                    ts = ThemeScrollButton.ABS_RIGHTPRESSED
                End If
                If state = ButtonState.Inactive Then
                    ts = ThemeScrollButton.ABS_RIGHTDISABLED
                End If
                If state = ButtonState.Checked Then
                    ts = ThemeScrollButton.ABS_RIGHTHOT
                End If
        End Select


        If Not DrawTheme(parentControl, gfx, rect, UXTHEMESCROLLBARCLASS, SBP_ARROWBTN, ts, False, "", contentRect) Then
            ' The classic fallback receives the original ButtonState, not the mapped theme state.
            ControlPaint.DrawScrollButton(gfx, rect, button, state)
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever theme data opens, without checking the results of the drawing calls.
    ''' False means nothing was drawn and the caller must paint.
    ''' </summary>
    Private Function DrawTheme(ByVal parentControl As System.Windows.Forms.Control, _
                               ByVal gfx As System.Drawing.Graphics, _
                               ByVal rect As System.Drawing.Rectangle, _
                               ByVal ThemeClass As String, ByVal partid As Integer, ByVal stateid As Integer, _
                               ByVal bDrawText As Boolean, ByVal text As String, ByVal contentRect As System.Drawing.Rectangle) As Boolean

        Dim theme As IntPtr = OpenThemeData(parentControl.Handle, ThemeClass)
        If theme <> IntPtr.Zero Then

            ' GetHdc locks the Graphics for GDI use until ReleaseHdc at the end; no GDI+ call on
            ' gfx may happen in between.
            Dim hDC As IntPtr = gfx.GetHdc
            Dim r As New RECT
            Dim q As New RECT
            ' Converts the managed Rectangle to RECT edges.
            r.left = rect.Left
            r.right = rect.Right
            r.bottom = rect.Bottom
            r.top = rect.Top

            DrawThemeBackground(theme, hDC, partid, stateid, r, r)
            ' q receives the part's content area; when text is drawn, it is then replaced by
            ' insets taken from contentRect.
            GetThemeBackgroundContentRect(theme, hDC, partid, stateid, r, q)
            If bDrawText Then
                ' ToHfont creates a new GDI font owned here. It is selected in, and the old font
                ' is restored before deleting it, since a font cannot be deleted while selected.
                Dim hFont As IntPtr = parentControl.Font.ToHfont()
                Dim fnt As IntPtr = SelectObject(hDC, hFont)

                ' Highlight area: 2 px in from contentRect's left, top, right and bottom.
                ' For (0,0,100,20) this gives (2,2)-(98,18).
                q.left = contentRect.Left + 2
                q.top = contentRect.Top + 2
                q.right = contentRect.Right - 2
                q.bottom = contentRect.Bottom - 2

                ' The highlighted-edit path applies only to the edit class and part in the
                ' TS_CHECKED state; And evaluates all three operands.
                If stateid = TS_CHECKED And partid = EP_EDITTEXT And ThemeClass = UXTHEMEEDITCLASS Then
                    Dim br As IntPtr = GetThemeSysColorBrush(theme, ThemeColors.TMT_HIGHLIGHT)
                    FillRect(hDC, q, br)
                    DeleteObject(br)

                End If
                ' The text box sits 3 px in, one pixel inside the highlight: (0,0,100,20) gives
                ' (3,3)-(97,17).
                q.left = contentRect.Left + 3
                q.top = contentRect.Top + 3
                q.right = contentRect.Right - 3
                q.bottom = contentRect.Bottom - 3

                If stateid = TS_CHECKED And partid = EP_EDITTEXT And ThemeClass = UXTHEMEEDITCLASS Then
                    SetBkMode(hDC, BKMODE_TRANSPARENT)
                    ' Highlighted text is drawn with plain DrawText so it takes the system
                    ' highlight-text colour rather than the theme's.
                    SetTextColor(hDC, GetSysColor(ThemeColors.TMT_HIGHLIGHTTEXT))
                    DrawText(hDC, text, -1, q, DT_WORDBREAK Or DT_SINGLELINE Or DT_VCENTER)
                Else

                    ' For other states the theme chooses the text colour for the part and state.
                    DrawThemeText(theme, hDC, partid, stateid, text, -1, DT_WORDBREAK Or DT_SINGLELINE Or DT_VCENTER, 0, q)
                End If
                SelectObject(hDC, fnt)
                DeleteObject(hFont)


            End If
            ' Released before the theme is closed, so the caller can use the Graphics again.
            gfx.ReleaseHdc(hDC)
            CloseThemeData(theme)
            Return True
        Else
            Return False
        End If
    End Function

End Module
