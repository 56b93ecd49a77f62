' Two TextBox subclasses that filter keystrokes. NumericTextBox, when Numeric is set, admits only
' keys that IsNumeric accepts, '.', backspace and a '-' at the start. On losing focus and on every
' Text assignment, it re-reads the text through ParseValue and rewrites it with FormatString,
' blanking zero while FormatZeroASBlank is set. TextBoxEx turns InputMask into a list of
' per-character slots, each with a caret range. KeyPress accepts a key only when IsCharValid can
' claim a free slot covering the caret, and Backspace frees the slot recorded for the previous
' position. An optional regular expression cancels Validating when the text does not match.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Globalization

Public Class NumericTextBox
    Inherits TextBox

    Private _formatString As String
    Private _numeric As Boolean
    Private _canBeNegative As Boolean
    Private _min As Double
    Private _max As Double
    ''' <summary>
    ''' Starts True, so a value of zero shows as an empty box until this is cleared.
    ''' </summary>
    Private _formatZeroAsBlank As Boolean = True


    Public Property FormatZeroASBlank() As Boolean
        Get
            Return _formatZeroAsBlank
        End Get
        Set(ByVal Value As Boolean)
            _formatZeroAsBlank = Value

        End Set
    End Property


    Public Property FormatString() As String
        Get
            Return _formatString
        End Get
        Set(ByVal Value As String)
            _formatString = Value
        End Set
    End Property

    Public Property Numeric() As Boolean
        Get
            Return _numeric
        End Get
        Set(ByVal Value As Boolean)
            _numeric = Value
        End Set
    End Property


    Public Property CanBeNegative() As Boolean
        Get
            Return _canBeNegative
        End Get
        Set(ByVal Value As Boolean)
            _canBeNegative = Value
        End Set
    End Property

    Public Property Max() As Double
        Get
            Return _max
        End Get
        Set(ByVal Value As Double)
            _max = Value
        End Set
    End Property

    Public Property Min() As Double
        Get
            Return _min
        End Get
        Set(ByVal Value As Double)
            _min = Value
        End Set
    End Property

    ''' <summary>
    ''' The base handler runs first, so KeyPress subscribers see the key before this filter, and any
    ''' Handled value they set is overwritten below. Setting Handled to True drops the character.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If Not Numeric Then
            e.Handled = False
            Exit Sub
        Else

            ' Keys that IsNumeric accepts pass straight through; every other key starts rejected
            ' and is re-admitted case by case.
            If IsNumeric(e.KeyChar) Then
                e.Handled = False
            Else
                e.Handled = True
                Select Case e.KeyChar
                    Case "."c
                        ' A '.' is accepted at any caret position, except caret 1 while the text
                        ' contains a '-'.
                        If SelectionStart = 0 Then
                            e.Handled = False
                        ElseIf Text.IndexOf("-") > -1 AndAlso SelectionStart = 1 Then
                            e.Handled = True
                        Else
                            e.Handled = False
                        End If
                    ' Backspace (code 8) is let through so characters can be erased.
                    Case ChrW(8)
                        e.Handled = False
                    ' A minus sign is admitted only when negatives are allowed and the caret is at
                    ' position 0.
                    Case "-"c
                        If CanBeNegative Then
                            If SelectionStart = 0 Then
                                e.Handled = False
                            Else
                                e.Handled = True
                            End If
                        Else
                            e.Handled = True
                        End If

                    Case Else
                        e.Handled = True
                End Select

            End If

        End If

    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)

        ' Typed text is read with "." as the decimal separator, formatted text in the current
        ' culture, and anything else by its leading number only. "12.5abc" becomes
        ' 12.5, which is then shown as "12.50" with FormatString "0.00".
        If Numeric Then
            ' Zero here also covers empty or non-numeric text, since ParseValue falls back to Val,
            ' which gives 0 for both. Assigning Text goes through the overridden setter, which
            ' formats again; re-parsing "12.50" yields the same string.
            If ParseValue(Text) = 0 AndAlso _formatZeroAsBlank Then
                Text = ""
            Else
                Text = Format(ParseValue(Text), FormatString)
            End If

        End If
        MyBase.OnLostFocus(e)
    End Sub
    ''' <summary>
    ''' Parses the current text on every read. It returns 0 when Numeric is off, which is also what
    ''' blank text yields.
    ''' </summary>
    Public ReadOnly Property Value() As Double
        Get
            If _numeric Then
                Return ParseValue(Text)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Every assignment, including the ones in OnLostFocus, passes through FormattedText before
    ''' reaching the base control; with Numeric off the string is stored unchanged.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = FormattedText(Value)
        End Set
    End Property
    ''' <summary>
    ''' Gives the text an assignment to Text would display. With FormatString "0.00", "7" gives
    ''' "7.00", and "0" gives "" while FormatZeroASBlank is True.
    ''' </summary>
    Public Function FormattedText(ByVal unformatedText As String) As String
        If _numeric Then
            If ParseValue(unformatedText) = 0 AndAlso _formatZeroAsBlank Then
                Return ""
            Else
                Return Format(ParseValue(unformatedText), _formatString)
            End If
        Else
            Return unformatedText
        End If
    End Function

    ''' <summary>
    ''' Tries three readings in order and returns the first that succeeds.
    ''' </summary>
    Private Function ParseValue(ByVal s As String) As Double
        Dim d As Double
        ' The invariant Float style takes '.' as the decimal point and allows sign and exponent
        ' but no group separators, so "1e3" gives 1000.
        If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        ' The current culture with Any admits group separators and currency symbols. Under a
        ' culture using ',' as its decimal separator, "1,5" fails the invariant pass and gives 1.5
        ' here.
        If Double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return d
        ' Val reads only the leading number, with '.' as the decimal point, and returns 0 when
        ' there is none, so "abc" and "" both give 0.
        Return Val(s)
    End Function

    Const WM_KEYUP As Integer = &H101

    ''' <summary>
    ''' Key-up messages are swallowed. They never reach the base WndProc, so the base control's
    ''' key-up processing, including the KeyUp event, does not run for this box.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_KEYUP
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

End Class

Public Class TextBoxEx
    Inherits TextBox

    ''' <summary>
    ''' The mask text as last assigned; _inputChars holds one slot per mask character built from it.
    ''' </summary>
    Dim _inputMask As String = ""
    Dim _inputChars As New InputCharsCollection
    ''' <summary>
    ''' Compiled from validExpression; while it is Nothing, Validating is never cancelled.
    ''' </summary>
    Dim _validExpression As Regex
    Dim _validString As String = ""

    Private Enum InputType
        Numeric = 1
        [Char] = 2
        Automatic = 4
    End Enum

    ''' <summary>
    ''' One mask position. type is the Unicode category of the mask character, and
    ''' StartPosition..LastPosition is the inclusive caret range in which the slot may take a key.
    ''' Used and RealPos record that it has taken one and at which caret position; RealPos is -1
    ''' when the slot is free.
    ''' </summary>
    Private Class InputChar

        Public [Used], Required As Boolean
        Public type As UnicodeCategory
        Public LastPosition As Integer
        Public StartPosition As Integer
        Public [Char] As Char
        Public CharValue As Char
        Public RealPos As Integer
        ''' <summary>
        ''' Declared Overloads rather than Overrides, so it replaces Object.ToString only when
        ''' called through an InputChar reference.
        ''' </summary>
        Public Overloads Function ToString() As String
            Return String.Format("Char:{0},StartPos:{1},LastPos:{2},Type:{3},Used:{4},AsciiChar:{6},Required:{5},RealPos:{7}", Me.Char, Me.StartPosition, Me.LastPosition, Me.type, Me.Used, Me.Required, Asc(Me.CharValue), Me.RealPos)
        End Function
    End Class

    ''' <summary>
    ''' An ordered list of slots in which the list index equals the mask index; SetPositions relies
    ''' on this.
    ''' </summary>
    Private Class InputCharsCollection
        Inherits CollectionBase

        Dim _inputMask As String
        ''' <summary>
        ''' Builds all slots for a mask. Positions need the whole list, so SetPositions runs only
        ''' after every character has been added.
        ''' </summary>
        Public Overloads Sub Add(ByVal value As String)
            Me._inputMask = value

            For index As Integer = 0 To value.Length - 1
                Add(value(index), index)

            Next
            SetPositions()

        End Sub


        ''' <summary>
        ''' '9' and 'A' are required, '0' and 'a' optional, and any other character is a required
        ''' literal. The category comes from the mask character itself, so '9' and '0' are both
        ''' DecimalDigitNumber.
        ''' </summary>
        Private Overloads Sub Add(ByVal value As Char, ByVal pos As Integer)
            Dim ic As New InputChar
            With ic
                .type = System.Char.GetUnicodeCategory(value)
                .LastPosition = pos
                .Char = value
                .CharValue = ChrW(0)
                .RealPos = -1

            End With
            Select Case CStr(value)
                Case "9", "A"
                    ic.Required = True

                Case "0", "a"
                    ic.Required = False
                Case Else
                    ic.Required = True

            End Select

            Me.List.Add(ic)

        End Sub

        ''' <summary>
        ''' The first pass gives each slot the previous slot's start, plus one when the previous
        ''' slot is required. It reads List(LastPosition - 1), which is valid only while
        ''' LastPosition still equals the index, so it must come before the second pass. Walking
        ''' backwards, the second pass lets each optional slot inherit the end of the slot after it,
        ''' so a run of optional slots stretches to the next required one. For mask "90A" the starts
        ''' are 0,1,1 and the ends 0,2,2.
        ''' </summary>
        Private Sub SetPositions()
            For Each ic As InputChar In List
                If ic.LastPosition = 0 Then
                    ic.StartPosition = 0
                ElseIf Not ic.Required Then
                    If Not CType(Me.List(ic.LastPosition - 1), InputChar).Required Then
                        ic.StartPosition = CType(Me.List(ic.LastPosition - 1), InputChar).StartPosition

                    Else
                        ic.StartPosition = CType(Me.List(ic.LastPosition - 1), InputChar).StartPosition + 1
                    End If
                ElseIf ic.Required Then
                    If Not CType(Me.List(ic.LastPosition - 1), InputChar).Required Then
                        ic.StartPosition = CType(Me.List(ic.LastPosition - 1), InputChar).StartPosition

                    Else
                        ic.StartPosition = CType(Me.List(ic.LastPosition - 1), InputChar).StartPosition + 1
                    End If
                End If
            Next
            For indx As Integer = Me.List.Count - 1 To 0 Step -1
                Dim ic As InputChar = CType(Me.List(indx), InputChar)
                If Not ic.Required AndAlso indx < Me.List.Count - 1 Then

                    ic.LastPosition = CType(Me.List(indx + 1), InputChar).LastPosition
                End If
            Next
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As InputChar
            Get
                Return CType(Me.List(index), InputChar)
            End Get
        End Property

        Public Function GetNextChars(ByVal value As String, ByVal iCurrentPosition As Integer) As Char()
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Replaces all slots and discards their Used state, so a new mask restarts tracking whatever
    ''' the current text is.
    ''' </summary>
    Public Property InputMask() As String
        Get
            Return Me._inputMask
        End Get
        Set(ByVal Value As String)
            Me._inputMask = Value
            Me._inputChars.Clear()
            Me._inputChars.Add(_inputMask)
        End Set
    End Property

    ''' <summary>
    ''' Empty or Nothing clears the regex. _validExpression is cleared before construction, so if
    ''' Regex rejects the pattern and throws, no old expression stays active while the string keeps
    ''' the new value.
    ''' </summary>
    Public Property validExpression() As String
        Get
            Return Me._validString
        End Get
        Set(ByVal Value As String)
            Me._validString = Value
            Me._validExpression = Nothing
            If Not Value Is Nothing Then
                If Value.Length > 0 Then
                    Me._validExpression = Nothing
                    Me._validExpression = New Regex(Value)
                End If
            End If

        End Set
    End Property


    Private Function IsValid() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Backspace frees the slot whose RealPos is the character just before the caret and lets the
    ''' key through. Any other key, and a backspace matching no slot, goes to IsCharValid, which
    ''' reserves a slot when it accepts.
    ''' </summary>
    Private Sub TextBoxEx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim key As Char = e.KeyChar

        If System.Char.GetUnicodeCategory(e.KeyChar) = UnicodeCategory.Control Then
            If Asc(e.KeyChar) = 8 Then
                For indx As Integer = 0 To _inputChars.Count - 1
                    Dim ic As InputChar = _inputChars.Item(indx)
                    If ic.RealPos = Me.SelectionStart - 1 Then
                        ic.Used = False
                        ic.CharValue = ChrW(0)
                        ic.RealPos = -1
                        e.Handled = False
                        Exit Sub
                    End If

                Next
            End If
        End If

        If IsCharValid(key, Me.SelectionStart) Then

            e.Handled = False
        Else
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' The first pass looks for a free required slot covering the caret. A matching category is
    ''' accepted outright for digits, while other categories need the exact mask character, and the
    ''' first covering required slot of a different category ends the search. The second pass offers
    ''' the key to free optional digit slots up to that point. With mask "90A", after '5' at caret
    ''' 0, a '7' at caret 1 hits the required 'A' (a letter) and stops; the optional '0' (range
    ''' 1..2) then takes it.
    ''' </summary>
    Private Function IsCharValid(ByVal c As Char, ByVal iCurrentPos As Integer) As Boolean

        Dim indx As Integer, skipPos As Integer = -1

        For indx = 0 To _inputChars.Count - 1
            Dim ic As InputChar = _inputChars.Item(indx)
            skipPos = indx
            If iCurrentPos >= ic.StartPosition AndAlso _
            iCurrentPos <= ic.LastPosition AndAlso _
            ic.Required AndAlso _
            Not ic.Used Then
                If System.Char.GetUnicodeCategory(c) = ic.type Then

                    Select Case ic.type
                        Case UnicodeCategory.DecimalDigitNumber
                            ic.Used = True
                            ic.RealPos = iCurrentPos
                            Return True

                        Case Else
                            If ic.Char = c Then
                                ic.Used = True
                                ic.RealPos = iCurrentPos
                                Return True
                            End If
                    End Select

                Else
                    skipPos = indx
                    Exit For
                End If
            End If

        Next

        For indx = 0 To skipPos
            Dim ic As InputChar = _inputChars.Item(indx)
            If iCurrentPos >= ic.StartPosition AndAlso _
            iCurrentPos <= ic.LastPosition AndAlso _
            Not ic.Required AndAlso _
            Not ic.Used AndAlso _
            System.Char.GetUnicodeCategory(c) = ic.type Then
                Select Case ic.type
                    Case UnicodeCategory.DecimalDigitNumber
                        ic.Used = True
                        ic.RealPos = iCurrentPos
                        Return True
                End Select


            End If

        Next

        ' Rejection also clears any selection length, leaving the caret at SelectionStart.
        Me.SelectionLength = 0
        Return False

    End Function

    ''' <summary>
    ''' IsMatch accepts a match anywhere in the text, so a pattern needs ^ and $ to constrain the
    ''' whole value.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        If Not _validExpression Is Nothing Then
            e.Cancel = Not _validExpression.IsMatch(Me.Text)

        End If

        MyBase.OnValidating(e)
    End Sub

    ''' <summary>
    ''' Delete is marked handled so it removes no text; Backspace, which also frees its slot, is the
    ''' key path for erasing.
    ''' </summary>
    Private Sub TextBoxEx_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Delete Then

            e.Handled = True
        End If
    End Sub
End Class
