' Displays a bound column's values as non-editable text in a DataGrid, so the edit hooks do
' nothing and the constructor marks the column read-only. Painting flows from the four-argument
' overload through the five-argument one, which supplies fixed brushes, into the seven-argument
' overload that does the drawing. There the background and text brushes are picked from the
' UseBackColor, UseForeColor and UseSelectedRow switches and the SelectedRow index, and
' right-aligned text is placed by measuring its width.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class DataGridLabelColumn
    Inherits DataGridColumnStyle

    ''' <summary>
    ''' Fills the cell background only when UseBackColor is True; the five-argument Paint also
    ''' builds a brush from it.
    ''' </summary>
    Private _backColor As Color = Color.Gray
    Private _useBackColor As Boolean = False
    Private _useForeColor As Boolean = False
    Private _foreColor As Color = Color.Black

    Private _autoScale As Boolean = False

    ''' <summary>
    ''' -1 matches no grid row, since grid rows start at 0, so no row is highlighted until this is
    ''' set.
    ''' </summary>
    Private _selectedRow As Integer = -1
    Private _useSelectedRow As Boolean = False
    Private _selectedRowBackColor As Color = Color.DarkBlue
    Private _selectedRowForeColor As Color = Color.White

#Region "Properties"
    Public Property SelectedRow() As Integer
        Get
            Return _selectedRow
        End Get
        Set(ByVal value As Integer)
            _selectedRow = value
            ' Redraws the column so the highlight moves to the new row at once.
            Me.Invalidate()
        End Set
    End Property

    Public Property UseSelectedRow() As Boolean
        Get
            Return _useSelectedRow
        End Get
        Set(ByVal value As Boolean)
            _useSelectedRow = value
        End Set
    End Property

    Public Property SelectedRowBackColor() As Color
        Get
            Return _selectedRowBackColor
        End Get
        Set(ByVal value As Color)
            _selectedRowBackColor = value
        End Set
    End Property

    Public Property SelectedRowForeColor() As Color
        Get
            Return _selectedRowForeColor
        End Get
        Set(ByVal Value As Color)
            _selectedRowForeColor = Value
        End Set
    End Property


    Public Property AutoScale() As Boolean
        Get
            Return _autoScale
        End Get
        Set(ByVal value As Boolean)
            _autoScale = value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return _backColor
        End Get
        Set(ByVal Value As Color)
            _backColor = Value
        End Set
    End Property

    Public Property UseBackColor() As Boolean
        Get
            Return _useBackColor
        End Get
        Set(ByVal Value As Boolean)
            _useBackColor = Value
        End Set
    End Property

    Public Property UseForeColor() As Boolean
        Get
            Return _useForeColor
        End Get
        Set(ByVal Value As Boolean)
            _useForeColor = Value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return _foreColor
        End Get
        Set(ByVal Value As Color)
            _foreColor = Value
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        ' Marks the column read-only in the base style so the grid does not treat its cells as
        ' editable; Abort, Edit and Commit below are empty to match.
        MyBase.ReadOnly = True
    End Sub

    Protected Overloads Overrides Sub Abort(ByVal rowNum As Integer)

    End Sub


    Protected Overloads Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean

    End Function

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)

    End Sub


    Protected Overloads Overrides Function GetMinimumHeight() As Integer
        ' Leaves 8 pixels around the text: with a 13-pixel font the minimum row height is 21.
        Return Me.FontHeight + 8
    End Function

    Protected Overloads Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return FontHeight + 8
    End Function

    Protected Overloads Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Drawing.Size
        ' Width is a fixed 100 pixels; the height matches GetPreferredHeight.
        Return New Size(100, FontHeight + 8)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        ' Passes alignToRight as False; placement is decided by the Alignment property in the full
        ' overload.
        Me.Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        ' The Using block releases the brush built from BackColor once the full Paint has
        ' returned, so that overload must not keep the brush.
        Using sbBackColor As New SolidBrush(_backColor)
            Me.Paint(g, bounds, source, rowNum, Brushes.Red, sbBackColor, alignToRight)
        End Using
    End Sub


    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)

        ' Reads the cell value for rowNum through the bound currency manager.
        Dim value As Object = GetColumnValueAtRow(source, rowNum)
        Dim text As String

        ' The bound property's converter turns the value into display text; when it cannot convert
        ' to String, or the conversion throws, text stays Nothing.
        Dim tc As TypeConverter = PropertyDescriptor.Converter

        ' Ensure the conversion can take place.
        If tc.CanConvertTo(GetType(String)) Then
            Try

                ' Get the value to display, as a string.
                text = tc.ConvertTo(value, GetType(String))
            Catch
                ' If the conversion failed, show a message.
                MsgBox("Error While Painting")
            End Try
        End If
        ' Set the required values.

        Dim recBounds As Rectangle = bounds
        ' Draw the background.

        If Not _useBackColor Then ' Draw the background.
            ' Without UseBackColor the grid's brush is used, except that the highlighted row gets
            ' SelectedRowBackColor when UseSelectedRow is on.
            If _useSelectedRow Then
                If rowNum = SelectedRow Then
                    Dim sbSelectedRow As New SolidBrush(_selectedRowBackColor)
                    g.FillRectangle(sbSelectedRow, recBounds)
                    sbSelectedRow.Dispose()
                Else
                    g.FillRectangle(backBrush, recBounds)
                End If
            Else
                g.FillRectangle(backBrush, recBounds)
            End If
        ElseIf _useSelectedRow Then
            If rowNum = SelectedRow Then
                Dim sbSelectedRow As New SolidBrush(_selectedRowBackColor)
                g.FillRectangle(sbSelectedRow, recBounds)
                sbSelectedRow.Dispose()
            Else
                ' With UseBackColor on, rows other than the highlighted one get BackColor instead
                ' of the grid's brush.
                Using sbBackColor As New SolidBrush(_backColor)
                    g.FillRectangle(sbBackColor, recBounds)
                End Using
            End If
        Else
            ' With UseBackColor on and no highlighting, every row is filled with BackColor.
            Dim sbBackground As New SolidBrush(_backColor)
            g.FillRectangle(sbBackground, recBounds)
            sbBackground.Dispose()
        End If

        ' Set the alignment on the boundary.
        recBounds.Offset(0, 2)
        ' Moving the top down 2 pixels and shrinking the height by 2 keeps the bottom edge fixed:
        ' Y 10, Height 20 becomes Y 12, Height 18, bottom still 30.
        recBounds.Height -= 2

        If alignToRight Then

        End If

        Dim actualforeBrush As Brush
        ' The text brush mirrors the background choice: the highlighted row uses
        ' SelectedRowForeColor, other rows use ForeColor when UseForeColor is on, and otherwise
        ' the grid's brush is used. Brushes made here are new objects and are released at the end.
        If Not _useForeColor Then
            If _useSelectedRow Then
                If rowNum = SelectedRow Then
                    actualforeBrush = New SolidBrush(_selectedRowForeColor)
                Else
                    actualforeBrush = foreBrush
                End If
            Else
                actualforeBrush = foreBrush
            End If
        ElseIf _useSelectedRow Then
            If rowNum = SelectedRow Then
                actualforeBrush = New SolidBrush(_selectedRowForeColor)
            Else
                actualforeBrush = New SolidBrush(_foreColor)
            End If
        Else
            actualforeBrush = New SolidBrush(_foreColor)
        End If

        ' The measured width of the text decides where right-aligned text starts.
        Dim szText As SizeF = g.MeasureString(text, DataGridTableStyle.DataGrid.Font)


        'Right Align
        If Alignment = HorizontalAlignment.Right Then
            ' The left edge is the right edge minus the text width: in a cell at X 0, width 100,
            ' text 40 wide starts at 60, while text 130 wide gives -30, left of the cell.
            Dim rTextBounds As RectangleF = RectangleF.FromLTRB(recBounds.X + recBounds.Width - szText.Width, recBounds.Y, recBounds.Right, recBounds.Bottom)
            Dim rAdjBounds As RectangleF = RectangleF.FromLTRB(recBounds.X, recBounds.Y, recBounds.Right, recBounds.Bottom)
            Dim RegionsArray1() As Region
            RegionsArray1 = g.MeasureCharacterRanges(text, DataGridTableStyle.DataGrid.Font, rTextBounds, New StringFormat(StringFormatFlags.NoWrap))

            ' Use the full bounds when the text is wider than the cell.
            If rTextBounds.X < rAdjBounds.X Then

                g.DrawString(text, DataGridTableStyle.DataGrid.Font, actualforeBrush, rAdjBounds, New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap))
            Else
                ' Drawing into the measured box puts the text flush against the right edge on one
                ' line.
                g.DrawString(text, DataGridTableStyle.DataGrid.Font, actualforeBrush, rTextBounds, New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap))
            End If
        Else
            'Left Align
            g.DrawString(text, DataGridTableStyle.DataGrid.Font, actualforeBrush, RectangleF.FromLTRB(recBounds.X, recBounds.Y, recBounds.Right, recBounds.Bottom))

        End If

        ' A brush created above, rather than the one passed in, is released here.
        If actualforeBrush IsNot foreBrush Then
            actualforeBrush.Dispose()
        End If

    End Sub

End Class
