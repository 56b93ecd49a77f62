Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Column style that edits a cell through one shared drop-down list. Edit places the list over
''' the cell. Commit, Leave and, optionally, SelectedIndexChanged write the selection back to
''' the bound row.
''' </summary>
Public Class DataGridComboBoxColumn
    Inherits DataGridColumnStyle

    Public Delegate Sub CommitedEventHandler()
    Public Event DataGridColumnCommittedEvent As DataGridColumnCommittedEventHandler
    Public Event Commited As CommitedEventHandler

    Private _isEditing As Boolean

    ''' <summary>
    ''' One instance serves every cell of the column. It is parented to the grid in
    ''' SetDataGridInColumn and moved and resized for each edit.
    ''' </summary>
    Private _comboBox As ComboBoxEx = New ComboBoxEx()

    Private _cellIsVisible As Boolean
    ''' <summary>
    ''' Row numbers start at 0, so -1 highlights no row.
    ''' </summary>
    Private _SelectedRow As Integer = -1
    Private _useSelectedRow As Boolean = False
    Private _SelectedRowBackColor As Color = Color.DarkBlue
    Private _SelectedRowForeColor As Color = Color.White

    Private _oldValue As Object = New Object()

    Private _allowEdit As Boolean = True

#Region "Properties"
    Public Property SelectedRow() As Integer
        Get
            Return _SelectedRow
        End Get
        Set(ByVal value As Integer)
            _SelectedRow = value
            ' Repaints the column so the highlight moves at once.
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
            Return _SelectedRowBackColor
        End Get
        Set(ByVal value As Color)
            _SelectedRowBackColor = value
        End Set
    End Property

    Public Property SelectedRowForeColor() As Color
        Get
            Return _SelectedRowForeColor
        End Get
        Set(ByVal Value As Color)
            _SelectedRowForeColor = Value
        End Set
    End Property


    ''' <summary>
    ''' When False, Edit and Abort return immediately and Commit reports success without
    ''' touching the data.
    ''' </summary>
    Public Property AllowEdit() As Boolean
        Get
            Return _allowEdit
        End Get
        Set(ByVal value As Boolean)
            _allowEdit = value
        End Set
    End Property

    Public ReadOnly Property ComboBox() As ComboBox
        Get
            Return _comboBox
        End Get
    End Property

    ' Gets or sets if the column should put the value into the
    ' bound value of the grid when SelectedIndexChanged fires.
    Private _CommitOnSelectedIndexChanged As Boolean = False
    ''' <summary>
    ''' When True, every selection change is written to the current row while editing, not only
    ''' on Commit or Leave.
    ''' </summary>
    Public Property CommitOnSelectedIndexChanged() As Boolean
        Get
            Return _CommitOnSelectedIndexChanged
        End Get
        Set(ByVal Value As Boolean)
            _CommitOnSelectedIndexChanged = Value
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        _comboBox.Visible = False
    End Sub

#Region "DataGridTextBoxColumn Edit Methods"

    Protected Overloads Overrides Sub Abort(ByVal rowNum As Integer)

        ' Abort only hides the list and unhooks its handlers. Values already written by
        ' SelectedIndexChanged or Leave stay in the data.
        If Not _allowEdit Then
            Return
        End If

        _isEditing = False

        _comboBox.Bounds = Rectangle.Empty
        _comboBox.Visible = False
        RemoveHandler _comboBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
        RemoveHandler _comboBox.Leave, AddressOf Leave

        ' Ensure the control is no longer displayed.
        _comboBox.Hide()
    End Sub

    ''' <summary>
    ''' Returns True when the edit was written or there was nothing to write. Returning False
    ''' tells the grid the commit did not complete, which happens only when not editing and the
    ''' last Edit was for a visible cell.
    ''' </summary>
    Protected Overloads Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean

        If Not _allowEdit Then
            Return True
        End If

        If _isEditing Then

            ' Handlers are unhooked before the value is written, so the list's own events
            ' cannot write the row a second time.
            RemoveHandler _comboBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
            RemoveHandler _comboBox.Leave, AddressOf Leave
            _comboBox.Bounds = Rectangle.Empty
            _comboBox.Visible = False
            _isEditing = False

            ' Cascades change immediately, rather than on move to a new row.
            If dataSource.Position = -1 Then

                ' A position of -1 means the manager has no current row. Suspending and
                ' resuming binding resyncs it with the list before the row is selected again.
                dataSource.SuspendBinding()
                dataSource.ResumeBinding()

                If rowNum > -1 Then

                    dataSource.Position = rowNum

                End If

            End If


            ' Set the value into the data source.
            Dim result As Object = Me.ConvertType(dataSource, rowNum)

            SetColumnValueAtRow(dataSource, rowNum, result) ' convert to the type required.

            ' Hide the combo box.
            _comboBox.Hide()

            ' Notify listeners when the value has changed.
            If Not Object.Equals(_oldValue, result) Then
                RaiseEvent DataGridColumnCommittedEvent(Me, New DataGridColumnCommittedEventArgs(rowNum, Me))
            End If


            Return True

        ElseIf _cellIsVisible Then

            Return False

        End If

        Return True

    End Function

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)

        If Not _allowEdit Then
            Return
        End If

        _cellIsVisible = cellIsVisible

        ' The guard keeps a second Edit on the same cell from hooking the handlers twice and
        ' resetting the selection.
        If Not _isEditing Then
            ' Get the value to display.

            If cellIsVisible Then

                Dim value As Object = GetColumnValueAtRow(source, rowNum)

                ' Kept so Commit can tell whether the value changed.
                _oldValue = value

                ' Makes this row current, because SelectedIndexChanged and Leave write to the
                ' current position of the grid's own currency manager.
                source.Position = rowNum


                ' Use the TypeConverter to get the string value
                ' to be displayed.
                Dim tc As TypeConverter = PropertyDescriptor.Converter

                ' Ensure the conversion can take place.
                If tc.CanConvertTo(GetType(String)) Then

                    ' Parent the control.
                    _comboBox.Bounds = bounds

                    ' Show the ComboBox
                    _comboBox.Visible = True

                    ' flag the control as being in edit mode.
                    _isEditing = True

                    ' Handlers are hooked before the initial selection below. With
                    ' CommitOnSelectedIndexChanged set, that selection is written back to the
                    ' row at once.
                    AddHandler _comboBox.SelectedIndexChanged, AddressOf SelectedIndexChanged
                    AddHandler _comboBox.Leave, AddressOf Leave

                    ' Convert to a string value.
                    Dim result As String = tc.ConvertTo(value, GetType(String))

                    If MappingName = "LoadFactorReference" Then

                    End If
                    'If the item in question, (the column for display mamber) is not used
                    If (_comboBox.DisplayMember <> "") Then
                        ' With a DisplayMember set, the item whose display text matches the
                        ' cell's string form is selected, or none when no item matches.
                        _comboBox.SelectedIndex = _comboBox.FindStringExact(result)
                    Else
                        ' Items are matched by their string form against the cell's string
                        ' form. With no match, nothing is selected and the cell keeps its value.
                        _comboBox.SelectedIndex = -1
                        For Each item As Object In _comboBox.Items

                            Dim tcChild As TypeConverter
                            tcChild = TypeDescriptor.GetConverter(item.GetType)

                            If (CStr(tcChild.ConvertTo(item, GetType(String))) = result) Then
                                _comboBox.SelectedItem = item
                                Exit For
                            End If
                        Next

                    End If


                    ' Allow the control to have the focus.
                    _comboBox.Focus()
                End If

                ' Called for visible cells even when the converter cannot produce a string and
                ' the list stays hidden.
                ColumnStartedEditing(_comboBox)

            End If
        End If

    End Sub

#End Region

#Region "DataGridTextBoxColumn Painting Methods"

    Protected Overloads Overrides Function GetMinimumHeight() As Integer
        ' Four pixels of padding. A preferred height of 21 gives rows of 25.
        Return _comboBox.PreferredHeight + 4
    End Function

    Protected Overloads Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return _comboBox.PreferredHeight + 4
    End Function

    Protected Overloads Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Size
        ' The width is fixed at 100 whatever the value.
        Return New Size(100, _comboBox.PreferredHeight + 4)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        Me.Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        ' Without explicit brushes the cell is filled red and drawn in blue.
        Me.Paint(g, bounds, source, rowNum, Brushes.Red, Brushes.Blue, alignToRight)


    End Sub


    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)

        Dim value As Object = GetColumnValueAtRow(source, rowNum)
        Dim tc As TypeConverter = PropertyDescriptor.Converter

        ' Ensure the conversion can take place.
        If tc.CanConvertTo(GetType(String)) Then
            Try
                Dim text As String = tc.ConvertTo(value, GetType(String))

                ' Set the required values.
                Dim recBounds As Rectangle = bounds
                ' Draw the background.

                If _useSelectedRow Then
                    If rowNum = _SelectedRow Then
                        Dim sbSelectedRow As New SolidBrush(_SelectedRowBackColor)
                        ' Brushes made here are disposed here. Passed-in brushes belong to the
                        ' caller.
                        g.FillRectangle(sbSelectedRow, recBounds)
                        sbSelectedRow.Dispose()
                    Else
                        g.FillRectangle(backBrush, recBounds)
                    End If
                Else
                    g.FillRectangle(backBrush, recBounds)
                End If

                ' Set the alignment on the boundary.
                recBounds.Offset(0, 2)
                recBounds.Height -= 2

                If _useSelectedRow Then
                    If rowNum = _SelectedRow Then
                        Dim sbSelectedRow As New SolidBrush(_SelectedRowForeColor)
                        g.DrawString(text, DataGridTableStyle.DataGrid.Font, sbSelectedRow, RectangleF.FromLTRB(recBounds.X, recBounds.Y, recBounds.Right, recBounds.Bottom))
                        sbSelectedRow.Dispose()
                    Else
                        g.DrawString(text, DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(recBounds.X, recBounds.Y, recBounds.Right, recBounds.Bottom))
                    End If
                Else
                    g.DrawString(text, DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(recBounds.X, recBounds.Y, recBounds.Right, recBounds.Bottom))
                End If


            Catch
                MsgBox("Error While Painting")
            End Try
        Else
            ' Cannot handle the type of column.
            MsgBox("Error While Painting")
        End If

    End Sub

#End Region

    ' Called when the DataGrid actions needs to concede the focus to the ComboBox.
    Protected Overloads Overrides Sub ConcedeFocus()
        MyBase.ConcedeFocus()
    End Sub

    ' Called when the parent table style has changed.
    Protected Overloads Overrides Sub SetDataGridInColumn(ByVal value As DataGrid)

        ' A control has one parent, so the shared list leaves the old grid before joining the
        ' new one. With no new grid it is left unparented.
        MyBase.SetDataGridInColumn(value)

        ' Remove the ComboBox from the current parent
        ' if necessary.
        If Not _comboBox.Parent Is Nothing Then

            ' remove the ComboBox (this is why the object is treated
            ' as a singleton rather than created each time).
            _comboBox.Parent.Controls.Remove(_comboBox)
        End If

        ' Add the ComboBox to the new parant.
        If Not value Is Nothing Then

            value.Controls.Add(_comboBox)

        End If

    End Sub

    'Changes the value inside the dataset for the corresponding item
    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Writes to the grid's current position, which Edit set to the edited row.
        If _CommitOnSelectedIndexChanged Then

            Dim currencyManager As CurrencyManager
            ' DataGridTableStyle.DataGrid.BindingContext is the BindingContext of the DataGridTableStyle.
            ' DataGridTableStyle.DataGrid.DataSource is the datasource that the DataGridTableStyle is based in.
            currencyManager = CType(DataGridTableStyle.DataGrid.BindingContext(DataGridTableStyle.DataGrid.DataSource), CurrencyManager)

            ' If dataSource.Position is -1, then the binding has been reset and more action is required.
            If currencyManager.Position = -1 Then

                currencyManager.SuspendBinding()
                currencyManager.ResumeBinding()

            End If

            Dim result As Object = Me.ConvertType(currencyManager, currencyManager.Position)

            ' SetColumnValueAtRow() is a method from the DataGridColumnStyle class.
            MyBase.SetColumnValueAtRow(currencyManager, currencyManager.Position, result)

            ' we are done with the currencyManager
            currencyManager = Nothing

            'refresh the datagrid
            DataGridTableStyle.DataGrid.Invalidate()
        End If


    End Sub

    ''' <summary>
    ''' Unlike SelectedIndexChanged, this always writes the selection back, whatever
    ''' CommitOnSelectedIndexChanged says.
    ''' </summary>
    Private Sub Leave(ByVal sender As Object, ByVal e As EventArgs)

        Dim currencyManager As CurrencyManager
        ' DataGridTableStyle.DataGrid.BindingContext is the BindingContext of the DataGridTableStyle.
        ' DataGridTableStyle.DataGrid.DataSource is the datasource that the DataGridTableStyle is based in.
        currencyManager = CType(DataGridTableStyle.DataGrid.BindingContext(DataGridTableStyle.DataGrid.DataSource), CurrencyManager)

        ' If dataSource.Position is -1, then the binding has been reset and more action is required.
        If currencyManager.Position = -1 Then

            currencyManager.SuspendBinding()
            currencyManager.ResumeBinding()


        End If

        Dim result As Object = Me.ConvertType(currencyManager, currencyManager.Position)

        ' SetColumnValueAtRow() is a method from the DataGridColumnStyle class.
        MyBase.SetColumnValueAtRow(currencyManager, currencyManager.Position, result)

        ' we are done with the currencyManager
        currencyManager = Nothing

        ' refresh the datagrid
        DataGridTableStyle.DataGrid.Invalidate()


        ' Hide the combo box and select string into it - once left, does not need to be re-populated.
        _comboBox.Bounds = Rectangle.Empty
        _comboBox.Visible = False
        _isEditing = False
        RemoveHandler _comboBox.Leave, AddressOf Leave

    End Sub

    ''' <summary>
    ''' Turns the list selection into a value for the bound property. When nothing is selected,
    ''' or no conversion applies, it returns the value the cell held when editing started.
    ''' </summary>
    Private Function ConvertType(ByVal source As CurrencyManager, ByVal rowNum As Integer) As Object

        Dim tc As TypeConverter

        ' Set the new value, depending on whether a ComboBox.DisplayMember is set, and/or the PropertyDescriptor.PropertyType is the same type as the ComboBox.SelectedItem type
        If _comboBox.DisplayMember <> "" AndAlso _comboBox.SelectedItem IsNot Nothing Then
            ' Get the ComboBox.DisplayMember PropertyDescriptor from the underlying data type
            Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_comboBox.SelectedItem)
            ' The DisplayMember name must match a property of the selected item's type.
            Dim pd As PropertyDescriptor = pdc.Item(_comboBox.DisplayMember)
            ' Get the value to to set pd to
            Return pd.GetValue(_comboBox.SelectedItem)

        ElseIf (_comboBox.SelectedItem IsNot Nothing) Then
            ' If the PropertyDescriptor property is the same type as ComboBox.SelectedItem, then we don't need conversion
            If PropertyDescriptor.PropertyType Is _comboBox.SelectedItem.GetType Then

                ' the property descriptor is the same type as
                ' the selected object.  No conversion is needed
                MyBase.SetColumnValueAtRow(source, rowNum, _comboBox.SelectedItem)
                Return _comboBox.SelectedItem
            Else

                ' The ComboBox.SelectedItem type isn't the ame as PropertyDescriptor, so we'll try to convert between them
                tc = PropertyDescriptor.Converter
                ' For the most part if the selected item
                ' can be converted from, the property descriptor type
                ' can then be converted into the required type for the current cell.
                If tc.CanConvertFrom(_comboBox.SelectedItem.GetType) Then

                    ' Passing Nothing for context and culture lets the converter use the
                    ' current culture.
                    Return tc.ConvertFrom(Nothing, Nothing, _comboBox.SelectedItem)

                Else

                    ' Some types like OleColor can convert to multiple
                    ' types; these types can normaly only be converted from
                    ' strings so we want to check this reverse direction
                    ' first.
                    tc = TypeDescriptor.GetConverter(_comboBox.SelectedItem)

                    ' Tried only when the property's converter cannot read the item type. Here
                    ' the item's own converter is asked to produce the property type.
                    If tc.CanConvertTo(PropertyDescriptor.PropertyType) Then

                        Return tc.ConvertTo(_comboBox.SelectedItem, PropertyDescriptor.PropertyType)

                    End If
                End If

                ' Didn't work - could not convert.
            End If

        End If

        Return _oldValue

    End Function

    'This class overrides some methods in the combobox class.  This is needed because of painting and keyboard messages.
    Private Class ComboBoxEx
        Inherits ComboBox
        Private Const WM_KEYUP As Integer = &H101
        Private Const WM_KEYDOWN As Integer = &H100


        Protected Overrides Sub RefreshItem(ByVal index As Integer)
            MyBase.RefreshItem(index)
        End Sub

        Protected Overrides Sub SetItemsCore(ByVal items As System.Collections.IList)
            MyBase.SetItemsCore(items)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean

            Select Case keyData

                ' Tab is reported as an input key so it reaches the list instead of moving
                ' focus.
                Case Keys.Tab
                    Return True

            End Select

            MyBase.IsInputKey(keyData)

        End Function

        Protected Overrides Sub WndProc(ByRef m As Message)
            Select Case m.Msg

                ' Key down and key up messages are not passed to the base ComboBox. All other
                ' messages, character messages included, are.
                Case WM_KEYDOWN, WM_KEYUP

                Case Else
                    MyBase.WndProc(m)

            End Select
        End Sub
    End Class


End Class
