Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports TallaTra.Windows.Forms

''' <summary>
''' Each test builds its controls in memory or on a shown form and drives them through protected
''' handlers reached by reflection, so no real keyboard or mouse input is needed.
''' </summary>
Public Class WindowsFormsTests

  ''' <summary>
  ''' Row type bound to the grids and shown in the property view; Restraints starts at 9 while its
  ''' DefaultValue attribute says 3, so a reset that gives 3 proves the attribute was read rather
  ''' than the initializer.
  ''' </summary>
  Public Class Purlin
    Public Property Reference As String
    Public Property Span As Double
    Public Property Kind As String
    <DefaultValue(3)> Public Property Restraints As Integer = 9
  End Class

  ' Raises a key press as the control would receive it; True when the control lets it through.
  Private Shared Function Press(ByVal box As Control, ByVal key As Char) As Boolean
    Dim e As New KeyPressEventArgs(key)
    ' OnKeyPress is protected, so it is reached through reflection; it only raises the event and
    ' puts no character into the text, which is why callers append accepted keys themselves.
    GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {e})
    Return Not e.Handled
  End Function

  Private Shared Function Validates(ByVal box As Control) As Boolean
    Dim e As New CancelEventArgs()
    ' Raises Validating the same way; a False result means a handler set Cancel, as a failed check
    ' does.
    GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {e})
    Return Not e.Cancel
  End Function

  <Fact>
  Public Sub NumericTextBoxFiltersKeysAndFormats()
    Using box As New NumericTextBox With {.Numeric = True, .FormatString = "0.00"}
      Assert.True(Press(box, "5"c))
      Assert.True(Press(box, "."c))
      ' ChrW(8) is backspace, accepted as an editing key beside digits and the decimal point.
      Assert.True(Press(box, ChrW(8)))
      Assert.False(Press(box, "a"c))
      ' A minus sign is refused until CanBeNegative is set.
      Assert.False(Press(box, "-"c))
      box.CanBeNegative = True
      Assert.True(Press(box, "-"c))
      ' Setting Text applies FormatString at once: 12.5 is shown as "12.50" while Value keeps the
      ' number.
      box.Text = "12.5"
      Assert.Equal("12.50", box.Text)
      Assert.Equal(12.5, box.Value)
      ' A zero value is shown as an empty box rather than as "0.00".
      box.Text = "0"
      Assert.Equal("", box.Text)
    End Using
  End Sub

  <Fact>
  Public Sub NumericTextBoxKeepsAThousandsFormattedValue()
    Using box As New NumericTextBox With {.Numeric = True, .FormatString = "#,##0.00", .Text = "1234.5"}
      ' The format is applied when focus is lost; the group separator in "1,234.50" must still
      ' parse back to 1234.5 for Value.
      GetType(Control).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {EventArgs.Empty})
      Assert.Equal("1,234.50", box.Text)
      Assert.Equal(1234.5, box.Value)
    End Using
  End Sub

  <Fact>
  Public Sub MaskedTextBoxFiltersKeysAndValidates()
    ' Mask 99-99 takes digits at positions 0, 1, 3 and 4 and the literal dash at 2; the regular
    ' expression then checks the whole text on validation.
    Using box As New TextBoxEx With {.InputMask = "99-99", .validExpression = "^\d\d-\d\d$"}
      For Each key As Char In "12-34"
        Assert.True(Press(box, key))
        box.AppendText(key)
      Next
      ' With five characters in the box the mask is full, so a sixth key is refused.
      Assert.False(Press(box, "5"c))
      Assert.True(Validates(box))
      Assert.True(Press(box, ChrW(8)))
      ' With "12-3" and the caret at 4 the next position wants a digit, so x is refused and 4
      ' accepted; Press adds nothing, so the text stays "12-3" and fails the expression.
      box.Text = "12-3"
      box.SelectionStart = 4
      Assert.False(Press(box, "x"c))
      Assert.True(Press(box, "4"c))
      Assert.False(Validates(box))
    End Using
  End Sub

  <Fact>
  Public Sub ClearedValidExpressionNoLongerValidates()
    Using box As New TextBoxEx With {.validExpression = "^\d$", .Text = "x"}
      ' Clearing the expression drops the check, so "x", which failed ^\d$, now validates.
      box.validExpression = ""
      Assert.True(Validates(box))
    End Using
  End Sub

  <Fact>
  Public Sub DataGridColumnStylesPaintAndCommitEdits()
    Dim rows As New List(Of Purlin) From {New Purlin With {.Reference = "P170/120", .Span = 1.5, .Kind = "X"}, New Purlin With {.Reference = "P200/140", .Span = 2, .Kind = "Y"}}
    Dim label As New DataGridLabelColumn With {.MappingName = "Reference"}
    ' UseSelectedRow with SelectedRow 0 makes this column paint row 0's cell in DarkBlue; the
    ' pixel checks below sample 2 px inside the cells of rows 0 and 1 in column 1, as
    ' GetCellBounds takes row then column.
    Dim numeric As New DataGridNumericTextBoxColumn With {.MappingName = "Span", .UseSelectedRow = True, .SelectedRow = 0}
    numeric.NumericTextBox.FormatString = "0.00"
    Dim combo As New DataGridComboBoxColumn With {.MappingName = "Kind"}
    combo.ComboBox.Items.AddRange(New Object() {"X", "Y", "Z"})
    Dim committed As New List(Of String)
    AddHandler numeric.DataGridColumnCommittedEvent, Sub(s, e) committed.Add("Span " & e.Row)
    AddHandler combo.DataGridColumnCommittedEvent, Sub(s, e) committed.Add("Kind " & e.Row)
    Using form As New Form With {.Size = New Size(500, 300)}
      Dim grid As DataGrid = ShowGrid(form, rows, label, numeric, combo)
      Using picture As New Bitmap(grid.Width, grid.Height)
        grid.DrawToBitmap(picture, New Rectangle(0, 0, grid.Width, grid.Height))
        Dim selected As Rectangle = grid.GetCellBounds(0, 1)
        Assert.Equal(Color.DarkBlue.ToArgb(), picture.GetPixel(selected.X + 2, selected.Y + 2).ToArgb())
        Dim other As Rectangle = grid.GetCellBounds(1, 1)
        Assert.NotEqual(Color.DarkBlue.ToArgb(), picture.GetPixel(other.X + 2, other.Y + 2).ToArgb())
      End Using
      ' Entering the cell loads 1.5 into the column's NumericTextBox through its 0.00 format;
      ' moving to another cell commits the typed 7 to row 0 and raises the committed event with
      ' that row.
      grid.CurrentCell = New DataGridCell(0, 1)
      Assert.Equal("1.50", numeric.NumericTextBox.Text)
      numeric.NumericTextBox.Text = "7"
      grid.CurrentCell = New DataGridCell(1, 2)
      Assert.Equal("Y", combo.ComboBox.SelectedItem)
      ' Index 2 is "Z"; leaving for cell (0,0) commits it to row 1, so the events arrive in edit
      ' order.
      combo.ComboBox.SelectedIndex = 2
      grid.CurrentCell = New DataGridCell(0, 0)
    End Using
    ' The values are checked after the form is disposed, on the bound list itself.
    Assert.Equal(7.0, rows(0).Span)
    Assert.Equal("Z", rows(1).Kind)
    Assert.Equal(New String() {"Span 0", "Kind 1"}, committed.ToArray())
  End Sub

  <Fact>
  Public Sub ComboCellMatchingNoItemKeepsItsValue()
    Dim rows As New List(Of Purlin) From {New Purlin With {.Kind = "Y"}, New Purlin With {.Kind = "Q"}}
    Dim combo As New DataGridComboBoxColumn With {.MappingName = "Kind"}
    combo.ComboBox.Items.AddRange(New Object() {"X", "Y"})
    Using form As New Form With {.Size = New Size(300, 200)}
      Dim grid As DataGrid = ShowGrid(form, rows, combo, New DataGridLabelColumn With {.MappingName = "Reference"})
      ' Row 1's "Q" matches none of the items; entering its combo cell and leaving for the label
      ' column must not replace it with a pick or a blank.
      grid.CurrentCell = New DataGridCell(0, 0)
      grid.CurrentCell = New DataGridCell(1, 0)
      grid.CurrentCell = New DataGridCell(1, 1)
    End Using
    Assert.Equal("Q", rows(1).Kind)
  End Sub

  <Fact>
  Public Sub ComboCellWithDisplayMemberKeepsItsValue()
    Dim rows As New List(Of Purlin) From {New Purlin With {.Kind = "Y"}, New Purlin With {.Kind = "Q"}}
    Dim combo As New DataGridComboBoxColumn With {.MappingName = "Kind"}
    ' Items are objects shown by their Kind while cells hold strings; leaving a cell with no new
    ' pick must keep the strings rather than write an item object.
    combo.ComboBox.Items.AddRange(New Object() {New Purlin With {.Kind = "X"}, New Purlin With {.Kind = "Y"}})
    combo.ComboBox.DisplayMember = "Kind"
    Using form As New Form With {.Size = New Size(300, 200)}
      Dim grid As DataGrid = ShowGrid(form, rows, combo, New DataGridLabelColumn With {.MappingName = "Reference"})
      grid.CurrentCell = New DataGridCell(0, 0)
      grid.CurrentCell = New DataGridCell(1, 0)
      grid.CurrentCell = New DataGridCell(1, 1)
    End Using
    Assert.Equal("Y", rows(0).Kind)
    Assert.Equal("Q", rows(1).Kind)
  End Sub

  <Fact>
  Public Sub PropertyViewAndOutputListFillTheirPanel()
    Dim purlin As New Purlin With {.Reference = "P170/120"}
    Using form As New Form, view As New PropertyView(), output As New OutputList()
      Dim panel As New Panel With {.Dock = DockStyle.Fill}
      ' The placeholder Label shows that Show clears the panel before adding the view.
      panel.Controls.Add(New Label())
      form.Controls.Add(panel)
      form.Show()
      view.Show(panel)
      Assert.Equal(1, panel.Controls.Count)
      Assert.Same(view, panel.Controls(0))
      Assert.Equal(DockStyle.Fill, view.Dock)
      Assert.True(view.Visible)
      view.SelectedObject = purlin
      ' Reset takes the DefaultValue of 3, not the initializer's 9.
      view.ResetProperty("Restraints")
      Assert.Equal(3, purlin.Restraints)
      ' Showing the output list in the same panel replaces the property view.
      output.Show(panel)
      Assert.Equal(1, panel.Controls.Count)
      Assert.Same(output, panel.Controls(0))
      output.AddItem("first")
      output.AddItem("second")
      ' AddItem lands in the list box that is the output list's first control.
      Dim list As ListBox = CType(output.Controls(0), ListBox)
      Assert.Equal(New Object() {"first", "second"}, New System.Collections.ArrayList(list.Items).ToArray())
      output.Clear()
      Assert.Empty(list.Items)
    End Using
  End Sub

  ' Left unset, none throws: a numeric column's FormatString (the plain value is painted), a combo
  ' cell's value (the pick is committed), a TextBoxEx's InputMask (keys are refused).
  <Fact>
  Public Sub UnsetFormatCellAndMaskDoNotThrow()
    Dim rows As New List(Of Purlin) From {New Purlin With {.Span = 1.5}}
    Using form As New Form With {.Size = New Size(300, 200)}
      ' No FormatString is set, so painting must fall back to the plain value.
      Dim grid As DataGrid = ShowGrid(form, rows, New DataGridNumericTextBoxColumn With {.MappingName = "Span"})
      Using picture As New Bitmap(grid.Width, grid.Height)
        grid.DrawToBitmap(picture, New Rectangle(0, 0, grid.Width, grid.Height))
      End Using
    End Using
    Dim combo As New DataGridComboBoxColumn With {.MappingName = "Kind"}
    combo.ComboBox.Items.AddRange(New Object() {"X", "Y"})
    Using form As New Form With {.Size = New Size(300, 200)}
      Dim grid As DataGrid = ShowGrid(form, rows, combo, New DataGridLabelColumn With {.MappingName = "Reference"})
      grid.CurrentCell = New DataGridCell(0, 0)
      ' The row's Kind starts as Nothing; the pick "Y" is committed when the cell is left.
      combo.ComboBox.SelectedIndex = 1
      grid.CurrentCell = New DataGridCell(0, 1)
    End Using
    Assert.Equal("Y", rows(0).Kind)
    Using box As New TextBoxEx()
      ' A TextBoxEx with no InputMask refuses every key, backspace included.
      Assert.False(Press(box, "1"c))
      Assert.False(Press(box, ChrW(8)))
    End Using
  End Sub

  <Fact>
  Public Sub NumericColumnPaintsAndEditsAnEmptyDatabaseCell()
    ' Named as its type, the name ShowGrid maps the table style to.
    Dim table As New Data.DataTable("DataTable")
    table.Columns.Add("Span", GetType(Double))
    ' A single DBNull row covers painting and editing a cell with no value; the editor then shows
    ' empty text.
    table.Rows.Add(DBNull.Value)
    Dim numeric As New DataGridNumericTextBoxColumn With {.MappingName = "Span"}
    Using form As New Form With {.Size = New Size(300, 200)}
      Dim grid As DataGrid = ShowGrid(form, table, numeric)
      Using picture As New Bitmap(grid.Width, grid.Height)
        grid.DrawToBitmap(picture, New Rectangle(0, 0, grid.Width, grid.Height))
      End Using
      grid.CurrentCell = New DataGridCell(0, 0)
      Assert.Equal("", numeric.NumericTextBox.Text)
    End Using
  End Sub

  Private Shared Function ShowGrid(ByVal form As Form, ByVal rows As Object, ByVal ParamArray columns As DataGridColumnStyle()) As DataGrid
    Dim grid As New DataGrid With {.Dock = DockStyle.Fill}
    ' The style applies only if its MappingName matches the list name the grid reads from its data
    ' source, and here it is taken from the type name of the rows object.
    Dim style As New DataGridTableStyle With {.MappingName = rows.GetType().Name}
    style.GridColumnStyles.AddRange(columns)
    grid.TableStyles.Add(style)
    grid.DataSource = rows
    form.Controls.Add(grid)
    form.Show()
    ' Pumps pending messages so the shown grid has created its handle and laid out before callers
    ' measure cells, paint it or move the current cell.
    Application.DoEvents()
    Return grid
  End Function

End Class
