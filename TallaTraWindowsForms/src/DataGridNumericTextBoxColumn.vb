''' <summary>
''' A DataGrid column style that edits cells through one hidden NumericTextBoxEx hosted on the grid,
''' and paints cells itself with an optional highlighted row. Edit saves the cell's text in
''' _oldValue, places the box over a visible cell and marks editing. Commit then converts the box
''' text through the bound property's TypeConverter, writes it to the row, and raises
''' DataGridColumnCommittedEvent when the text differs from the old value passed through
''' FormattedText. Abort puts the old text back instead. SetDataGridInColumn moves the box into
''' whichever grid owns the column, so Edit and Paint need that grid attached first.
''' </summary>
Public Class DataGridNumericTextBoxColumn
    Inherits System.Windows.Forms.DataGridColumnStyle

    Public Event DataGridColumnCommittedEvent As DataGridColumnCommittedEventHandler

    ''' <summary>
    ''' A single editor instance serves every row; each edit only moves it and refills it.
    ''' </summary>
    Private _numerictextbox As New NumericTextBoxEx
    ''' <summary>
    ''' Set between a visible Edit and the next Commit or Abort; Edit returns early while it is set,
    ''' so a repeated Edit cannot overwrite _oldValue in the middle of an edit.
    ''' </summary>
    Private _isEditing As Boolean
    ''' <summary>
    ''' Kept from the last Edit so that Commit, outside an edit, can report success for a cell that
    ''' was never shown in the box.
    ''' </summary>
    Private _cellIsVisible As Boolean
    ''' <summary>
    ''' -1 matches no row index, so no row is highlighted until one is chosen.
    ''' </summary>
    Private _SelectedRow As Integer = -1
    Private _useSelectedRow As Boolean = False
    Private _SelectedRowBackColor As System.Drawing.Color = Color.DarkBlue
    Private _SelectedRowForeColor As System.Drawing.Color = Color.White
    Private _oldValue As String

    Public Property [SelectedRow]() As Integer
        Get
            Return _SelectedRow
        End Get
        Set(ByVal Value As Integer)
            _SelectedRow = Value
            ' Repaints the column so the highlight moves at once; UseSelectedRow and the two
            ' colour setters do not repaint on their own.
            Invalidate()
        End Set
    End Property


    Public Property [UseSelectedRow]() As Boolean
        Get
            Return _useSelectedRow
        End Get
        Set(ByVal Value As Boolean)
            _useSelectedRow = Value
        End Set
    End Property

    Public Property [SelectedRowBackColor]() As System.Drawing.Color
        Get
            Return _SelectedRowBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _SelectedRowBackColor = Value
        End Set
    End Property
    Public Property [SelectedRowForeColor]() As System.Drawing.Color
        Get
            Return _SelectedRowForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _SelectedRowForeColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the private NumericTextBoxEx typed as its base NumericTextBox, so callers can set
    ''' Numeric or FormatString.
    ''' </summary>
    Public ReadOnly Property [NumericTextBox]() As NumericTextBox
        Get
            Return _numerictextbox
        End Get
    End Property
    Public Sub New()
        MyBase.New()
        ' Stays hidden until Edit places it over a cell.
        _numerictextbox.Visible = False
        _numerictextbox.Numeric = True
    End Sub

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        ' Detaches the handler and collapses the box to an empty rectangle so it no longer covers
        ' a cell, then restores the text Edit captured.
        _isEditing = False
        RemoveHandler _numerictextbox.TextChanged, AddressOf Me.TextChanged
        _numerictextbox.Bounds = Rectangle.Empty
        _numerictextbox.Text = _oldValue
        Invalidate()
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Boolean
        Dim objValue As Object
        Dim strtmp As String
        Dim strNew As String
        Dim tc As System.ComponentModel.TypeConverter

        ' Only an edit started by a visible Edit writes anything; the handler is detached and the
        ' box collapsed before the value is stored.
        If _isEditing Then

            RemoveHandler _numerictextbox.TextChanged, AddressOf Me.TextChanged
            _numerictextbox.Bounds = Rectangle.Empty
            _isEditing = False

            strtmp = _numerictextbox.Text
            ' Empty text is committed as 0, so clearing a cell stores zero rather than DBNull.
            If strtmp.Length = 0 Then
                _numerictextbox.Text = "0"
            End If

            If strtmp = "" Then
                strtmp = "0"
            End If

            tc = Me.PropertyDescriptor.Converter
            ' Types whose converter cannot read strings are left unchanged, but the commit still
            ' ends the edit and returns True.
            If tc.CanConvertFrom(GetType(String)) Then
                ' With no current position, binding is suspended and resumed so the position can
                ' then be moved to rowNum before the value is written.
                If (dataSource.Position = -1) Then
                    dataSource.SuspendBinding()
                    dataSource.ResumeBinding()
                    'Before position can be set, bindings must be added
                    If (rowNum > -1) Then
                        dataSource.Position = rowNum
                    End If
                End If
                objValue = tc.ConvertFrom(strtmp)
                SetColumnValueAtRow(dataSource, rowNum, objValue)
            End If

            Invalidate()

            ' The event fires only when the committed text differs from the old value as
            ' FormattedText renders it; for example, if the old value renders as "5" and the box
            ' still holds "5", nothing is raised.
            strNew = _numerictextbox.FormattedText(_oldValue)

            If Not strNew.Equals(strtmp) Then
                RaiseEvent DataGridColumnCommittedEvent(Me, New DataGridColumnCommittedEventArgs(rowNum, Me))
            End If

            Return True
        End If


        ' Outside an edit, a hidden cell counts as committed and a visible one reports failure.
        If Not _cellIsVisible Then
            Return True
        End If

        Return False
    End Function

    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        Dim objProperty As Object
        Dim strtmp As String
        _cellIsVisible = cellIsVisible
        If _isEditing = True Then
            Return
        End If

        objProperty = GetColumnValueAtRow(source, rowNum)
        ' DBNull shows as empty text; anything else goes through CStr, so the box always receives
        ' a string.
        If IsDBNull(objProperty) Then
            strtmp = ""
        Else
            strtmp = CStr(objProperty)
        End If

        ' Captured before the box changes, so Abort can restore it and Commit can compare against
        ' it.
        _oldValue = strtmp

        If cellIsVisible Then
            With _numerictextbox
                .Bounds = New Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height)
                .Text = strtmp
                .Visible = True

                ' The whole text is selected, so typing replaces the value.
                .SelectionStart = 0
                .SelectionLength = .TextLength

                AddHandler _numerictextbox.TextChanged, New System.EventHandler(AddressOf TextChanged)
                _isEditing = True

                .Focus()
            End With
            ' Tells the grid that this column is now editing through the box.
            ColumnStartedEditing(_numerictextbox)
        Else
            With _numerictextbox
                ' For a hidden cell the box gets the text but stays invisible, and _isEditing
                ' remains False.
                .Text = strtmp
                .Visible = False
            End With
        End If

        If _numerictextbox.Visible Then
            DataGridTableStyle.DataGrid.Invalidate(bounds)
        End If
    End Sub

    ''' <summary>
    ''' Rows are kept at least 4 px taller than the box so it fits when placed over a cell.
    ''' </summary>
    Protected Overrides Function GetMinimumHeight() As Integer
        Return _numerictextbox.PreferredHeight + 4
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As System.Drawing.Graphics, ByVal value As Object) As Integer
        Return _numerictextbox.PreferredHeight + 4
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, ByVal value As Object) As System.Drawing.Size
        ' Width is fixed at 100 whatever the value; only the height follows the box.
        Return New Size(100, _numerictextbox.PreferredHeight + 4)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer)
        Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        ' The default paint uses a red background brush and a blue text brush, forwarding
        ' alignToRight.
        Paint(g, bounds, source, rowNum, Brushes.Red, Brushes.Blue, alignToRight)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)

        Dim objValue As Object


        ' A null cell is drawn empty; otherwise in numeric mode the cell is converted with CDbl,
        ' so it must hold a number.
        If IsDBNull(GetColumnValueAtRow(source, rowNum)) Then
            objValue = String.Empty
        ElseIf _numerictextbox.Numeric Then
            objValue = CDbl(GetColumnValueAtRow(source, rowNum))
        Else
            objValue = CStr(GetColumnValueAtRow(source, rowNum))
        End If

        Dim formatString As String
        If _numerictextbox.FormatString <> "" Then
            ' Wraps FormatString into a composite format; for example, "N2" becomes "{0:N2}".
            formatString = String.Format("{0}{1}{2}", "{0:", _numerictextbox.FormatString, "}")
        Else
            formatString = "{0}"
        End If

        Dim r As Rectangle = bounds
        Dim b As Brush = foreBrush

        ' Highlighting needs both UseSelectedRow and a matching row; the brushes it creates here
        ' are disposed here.
        If _useSelectedRow Then
            If rowNum = _SelectedRow Then
                Dim backBrushTmp As New SolidBrush(_SelectedRowBackColor)
                g.FillRectangle(backBrushTmp, r)
                b = New SolidBrush(_SelectedRowForeColor)
                backBrushTmp.Dispose()
            Else
                g.FillRectangle(backBrush, r)
            End If
        Else
            g.FillRectangle(backBrush, r)
        End If

        ' The formatted text is measured, so the box fits what is drawn.
        Dim textSizeF As SizeF = g.MeasureString(String.Format(formatString, objValue), DataGridTableStyle.DataGrid.Font)

        If Alignment = HorizontalAlignment.Right Then
            Dim charRanges As Region()
            Dim measureRect As RectangleF
            Dim layoutRect As RectangleF

            ' The text box starts at the right edge minus the text width; for example, a cell at X
            ' 10 and 100 wide with 30-px text starts at 80.
            measureRect = RectangleF.FromLTRB(r.X + r.Width - textSizeF.Width, r.Y, r.Right, r.Bottom)
            layoutRect = RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom)

            charRanges = g.MeasureCharacterRanges(objValue.ToString(), DataGridTableStyle.DataGrid.Font, measureRect, New StringFormat(StringFormatFlags.NoWrap))

            ' When the text is wider than the cell, its left edge falls before the cell, so the
            ' whole cell is used as the layout instead.
            If measureRect.X < layoutRect.X Then
                g.DrawString(String.Format(formatString, objValue), DataGridTableStyle.DataGrid.Font, b, layoutRect, New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.FitBlackBox))
            Else
                g.DrawString(String.Format(formatString, objValue), DataGridTableStyle.DataGrid.Font, b, measureRect, New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.FitBlackBox))
            End If
        Else
            g.DrawString(String.Format(formatString, objValue), DataGridTableStyle.DataGrid.Font, b, RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom))
        End If

        ' Only the brush made for the selected row is disposed; the caller's brush is left alone.
        If Not b Is foreBrush Then
            b.Dispose()
        End If
    End Sub

    Private Sub TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overrides Sub SetDataGridInColumn(ByVal value As System.Windows.Forms.DataGrid)
        ' Detaches the box from any previous grid before adding it to the new one; passing Nothing
        ' only detaches it.
        If Not _numerictextbox.Parent Is Nothing Then
            _numerictextbox.Parent.Controls.Remove(_numerictextbox)
        End If

        If Not value Is Nothing Then
            value.Controls.Add(_numerictextbox)
        End If
    End Sub

    Private Class NumericTextBoxEx
        Inherits NumericTextBox
        Private Const WM_KEYUP As Integer = 257

        Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Key-up messages are swallowed before the base text box sees them; all other messages
            ' pass through.
            If m.Msg = WM_KEYUP Then
                Return
            End If

            MyBase.WndProc(m)
        End Sub
    End Class

End Class
