' Stands in for Infragistics.Win.UltraWinGrid.UltraGrid: a grid bound to a DataTable (or an
' UltraDataSource) that keeps its rows, columns, active cell, edits, filters and sort in its own
' model and shows them through a DataGridView in virtual mode. Cells are edited in a text box or
' combo box laid over the cell.
Imports System.ComponentModel
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly mLayout As UltraGridLayout
        Private mRows As RowsCollection
        Private ReadOnly mSelected As Selected
        Private ReadOnly mKeyMappings As New GridKeyActionMappings()
        Private ReadOnly mColScroll As ColScrollRegion
        Private mDataSource As Object
        Private mTable As DataTable
        Private mActiveRow As UltraGridRow
        Private mActiveCell As UltraGridCell
        Private mUpdating As Integer

        Friend ReadOnly View As GridView
        Private mVisibleRows As New List(Of UltraGridRow)
        Private mVisibleCols As New List(Of UltraGridColumn)
        Private mNeedCols, mNeedRows, mSyncPosted, mSyncing As Boolean
        Friend StoringValue As Boolean

        ' the editor laid over the cell being edited
        Private mEditCell As UltraGridCell
        Private mExitingCell As UltraGridCell
        Private ReadOnly mTextBox As EditTextBox
        Private ReadOnly mCombo As EditComboBox
        Private mEditControl As Control
        ' the calendar a date cell's date is picked from
        Private ReadOnly mCalendar As New MonthCalendar With {.MaxSelectionCount = 1}
        Private mCalDrop As ToolStripDropDown
        Private mCalFormat As String

        Public Event InitializeLayout As EventHandler(Of InitializeLayoutEventArgs)
        Public Event BeforeCellUpdate As EventHandler(Of BeforeCellUpdateEventArgs)
        Public Event AfterCellUpdate As EventHandler(Of CellEventArgs)
        Public Event BeforeCellListDropDown As EventHandler(Of CancelableCellEventArgs)
        Public Event BeforeSelectChange As EventHandler(Of BeforeSelectChangeEventArgs)
        Public Event BeforeEnterEditMode As CancelEventHandler
        Public Event AfterEnterEditMode As EventHandler
        Public Event BeforeExitEditMode As EventHandler(Of BeforeExitEditModeEventArgs)
        Public Event AfterExitEditMode As EventHandler
        Public Event CellDataError As EventHandler(Of CellDataErrorEventArgs)
        Public Event [Error] As EventHandler(Of ErrorEventArgs)
        Public Event AfterCellActivate As EventHandler
        Public Event AfterRowActivate As EventHandler
        Public Event DoubleClickCell As EventHandler(Of DoubleClickCellEventArgs)
        Public Event DoubleClickRow As EventHandler(Of DoubleClickRowEventArgs)
        Public Event BeforeSortChange As EventHandler(Of BeforeSortChangeEventArgs)
        Public Event AfterSortChange As EventHandler(Of BandEventArgs)
        Public Event BeforeColPosChanged As EventHandler(Of BeforeColPosChangedEventArgs)
        Public Event AfterColPosChanged As EventHandler(Of AfterColPosChangedEventArgs)
        Public Event BeforeColumnChooserDisplayed As EventHandler(Of BeforeColumnChooserDisplayedEventArgs)
        ''' <summary>
        ''' CellChange and ClickCell are declared but never raised in this stub. Infragistics raises
        ''' CellChange as the user changes the text of a cell being edited, and ClickCell when a
        ''' cell is clicked.
        ''' </summary>
        Public Event CellChange As EventHandler(Of CellEventArgs)
        Public Event ClickCell As EventHandler(Of ClickCellEventArgs)

        Public Sub New()
            mRows = New RowsCollection(Me)
            mSelected = New Selected(Me)
            mColScroll = New ColScrollRegion(Me)
            View = New GridView(Me)
            mTextBox = New EditTextBox(Me)
            mCombo = New EditComboBox(Me)
            mLayout = New UltraGridLayout(Me)
            Controls.Add(View)
            Size = New Size(300, 200)
        End Sub

        ' ------------------------------------------------------------ designer settings

        Public Property UseOsThemes As DefaultableBoolean
        ''' <summary>
        ''' UseOsThemes, UseFlatMode, UseAppStyling, SyncWithCurrencyManager and UpdateMode are only
        ''' stored here, and nothing in this stub reads them. In Infragistics they change how the
        ''' grid draws, whether it follows the currency manager and when edits are committed.
        ''' </summary>
        Public Property UseFlatMode As DefaultableBoolean
        Public Property UseAppStyling As Boolean
        Public Property SyncWithCurrencyManager As Boolean
        Public Property UpdateMode As Integer
        ''' <summary>
        ''' DataMember is ignored here, so a DataSet always shows its first table. In Infragistics,
        ''' DataMember names the table or relation the grid binds to.
        ''' </summary>
        Public Property DataMember As String
        Public Property SupportThemes As Boolean
        Public Property DisplayStyle As Integer

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return mLayout
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return mRows
            End Get
        End Property

        Public ReadOnly Property Selected As Selected
            Get
                Return mSelected
            End Get
        End Property

        Public ReadOnly Property KeyActionMappings As GridKeyActionMappings
            Get
                Return mKeyMappings
            End Get
        End Property

        Public ReadOnly Property ActiveColScrollRegion As ColScrollRegion
            Get
                Return mColScroll
            End Get
        End Property

        Private ReadOnly Property Band As UltraGridBand
            Get
                Return mLayout.Bands(0)
            End Get
        End Property

        ' ------------------------------------------------------------ binding

        ''' <summary>A DataTable, DataView, DataSet or UltraDataSource (its Table), or Nothing.</summary>
        Public Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(value As Object)
                Bind(value)
            End Set
        End Property

        Private Shared Function TableOf(source As Object) As DataTable
            If source Is Nothing Then Return Nothing
            If TypeOf source Is DataTable Then Return CType(source, DataTable)
            If TypeOf source Is DataView Then Return CType(source, DataView).Table
            If TypeOf source Is DataSet Then
                Dim ds As DataSet = CType(source, DataSet)
                Return If(ds.Tables.Count > 0, ds.Tables(0), Nothing)
            End If
            ' UltraDataSource keeps its rows in a DataTable it exposes as Table.
            Dim p As Reflection.PropertyInfo = source.GetType().GetProperty("Table")
            If p IsNot Nothing AndAlso GetType(DataTable).IsAssignableFrom(p.PropertyType) Then Return CType(p.GetValue(source, Nothing), DataTable)
            ' Any other kind of source throws here. Infragistics binds any IList, IListSource or
            ' IBindingList.
            Throw New ArgumentException("Unsupported data source: " & source.GetType().FullName)
        End Function

        Private Sub Bind(source As Object)
            If mEditCell IsNot Nothing Then CloseEditor()
            If mTable IsNot Nothing Then UnhookTable(mTable)
            mDataSource = source
            mTable = TableOf(source)
            mActiveRow = Nothing
            mActiveCell = Nothing
            mSelected.Cells.List.Clear()
            mSelected.Rows.List.Clear()
            Dim bnd As UltraGridBand = Band
            bnd.Columns.List.Clear()
            bnd.SortedColumns.Clear()
            mRows = New RowsCollection(Me)
            ' The view shows no rows of the old source until the posted sync builds the new ones.
            mVisibleRows = New List(Of UltraGridRow)
            If mTable IsNot Nothing Then
                For Each dc As DataColumn In mTable.Columns
                    Dim c As New UltraGridColumn(bnd, dc.ColumnName, dc.DataType, dc)
                    If dc.Caption <> dc.ColumnName Then c.Header.Caption = dc.Caption
                    bnd.Columns.AddColumn(c)
                Next
                For Each dr As DataRow In mTable.Rows
                    If dr.RowState <> DataRowState.Deleted Then mRows.List.Add(New UltraGridRow(Me, dr))
                Next
                HookTable(mTable)
            End If
            mNeedCols = True
            mNeedRows = True
            If mTable IsNot Nothing Then RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(mLayout))
            ' The grid follows the binding's current record, the first one after binding.
            If mTable IsNot Nothing Then ChangeActiveRow(mRows.List.FirstOrDefault())
            RequestSync(True)
        End Sub

        Private Sub HookTable(t As DataTable)
            AddHandler t.RowChanged, AddressOf Table_RowChanged
            AddHandler t.RowDeleted, AddressOf Table_RowDeleted
            AddHandler t.TableCleared, AddressOf Table_Cleared
        End Sub

        Private Sub UnhookTable(t As DataTable)
            RemoveHandler t.RowChanged, AddressOf Table_RowChanged
            RemoveHandler t.RowDeleted, AddressOf Table_RowDeleted
            RemoveHandler t.TableCleared, AddressOf Table_Cleared
        End Sub

        Private Sub Table_RowChanged(sender As Object, e As DataRowChangeEventArgs)
            If e.Action = DataRowAction.Add Then
                mRows.List.Add(New UltraGridRow(Me, e.Row))
                RequestSync(False)
            ElseIf Not StoringValue Then
                RequestRepaint()
            End If
        End Sub

        Private Sub Table_RowDeleted(sender As Object, e As DataRowChangeEventArgs)
            Dim r As UltraGridRow = mRows.List.FirstOrDefault(Function(x) x.DataRow Is e.Row)
            If r IsNot Nothing Then RemoveRow(r)
        End Sub

        Private Sub Table_Cleared(sender As Object, e As DataTableClearEventArgs)
            For Each r As UltraGridRow In mRows.List.ToList()
                RemoveRow(r)
            Next
        End Sub

        Private Sub RemoveRow(r As UltraGridRow)
            If mEditCell IsNot Nothing AndAlso mEditCell.Row Is r Then CloseEditor()
            mRows.List.Remove(r)
            If mActiveRow Is r Then
                mActiveRow = Nothing
                mActiveCell = Nothing
            End If
            mSelected.Rows.List.Remove(r)
            mSelected.Cells.List.RemoveAll(Function(c) c.Row Is r)
            RequestSync(False)
        End Sub

        ' ------------------------------------------------------------ active row and cell

        Public Property ActiveRow As UltraGridRow
            Get
                Return mActiveRow
            End Get
            Set(value As UltraGridRow)
                If value Is mActiveRow Then Return
                If Not ExitEditMode(False, False) Then Return
                ' The cell is deactivated; AfterCellActivate is raised only when a cell is activated.
                mActiveCell = Nothing
                ChangeActiveRow(value)
                ShowActive()
            End Set
        End Property

        Public Property ActiveCell As UltraGridCell
            Get
                Return mActiveCell
            End Get
            Set(value As UltraGridCell)
                If value Is mActiveCell Then Return
                If Not ExitEditMode(False, False) Then Return
                mActiveCell = value
                If value IsNot Nothing Then ChangeActiveRow(value.Row)
                RaiseEvent AfterCellActivate(Me, EventArgs.Empty)
                ShowActive()
            End Set
        End Property

        Private Sub ChangeActiveRow(row As UltraGridRow)
            If row Is mActiveRow Then Return
            If mActiveRow IsNot Nothing Then mActiveRow.Update()
            mActiveRow = row
            RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Activates a cell as the user does: the selection follows it.</summary>
        Private Sub MoveTo(cell As UltraGridCell)
            If cell Is Nothing Then Return
            ActiveCell = cell
            If mActiveCell Is cell AndAlso Not cell.Row.IsFilterRow Then ChangeSelection(New List(Of UltraGridCell) From {cell})
        End Sub

        Private Sub MoveToRow(row As UltraGridRow)
            If row Is Nothing Then Return
            If mActiveCell IsNot Nothing Then
                MoveTo(row.Cells(mActiveCell.Column))
            Else
                ActiveRow = row
            End If
        End Sub

        ''' <summary>Changes the selected cells, unless BeforeSelectChange cancels.</summary>
        Friend Sub ChangeSelection(cells As List(Of UltraGridCell))
            Dim cur As List(Of UltraGridCell) = mSelected.Cells.List
            If cur.Count = cells.Count AndAlso cur.All(Function(c) cells.Contains(c)) Then Return
            Dim proposed As New Selected(Me)
            proposed.Cells.List.AddRange(cells)
            Dim e As New BeforeSelectChangeEventArgs(proposed)
            RaiseEvent BeforeSelectChange(Me, e)
            If e.Cancel Then Return
            cur.Clear()
            cur.AddRange(cells)
            RequestRepaint()
        End Sub

        ' ------------------------------------------------------------ editing

        Friend ReadOnly Property EditingCell As UltraGridCell
            Get
                Return mEditCell
            End Get
        End Property

        Friend ReadOnly Property EditBox As TextBoxBase
            Get
                If mEditCell IsNot Nothing AndAlso mEditControl Is mTextBox Then Return mTextBox
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property EditorText As String
            Get
                If mEditControl Is Nothing Then Return ""
                Return mEditControl.Text
            End Get
        End Property

        ''' <summary>Whether the editor's text can be stored in the cell.</summary>
        Friend Function EditorTextIsValid(cell As UltraGridCell) As Boolean
            Dim v As Object = Nothing
            Dim text As String = If(cell.IsInEditMode, EditorText, cell.Text)
            Return TryParse(cell, text, v)
        End Function

        ''' <summary>Turns text typed in a cell into the value the cell stores.</summary>
        Private Function TryParse(cell As UltraGridCell, text As String, ByRef value As Object) As Boolean
            Dim col As UltraGridColumn = cell.Column
            If cell.Row.IsFilterRow Then value = text : Return True
            If col.ValueList IsNot Nothing Then
                Dim item As ValueListItem = col.ValueList.SortedItems().FirstOrDefault(Function(i) String.Equals(i.DisplayText, text, StringComparison.CurrentCultureIgnoreCase))
                If item IsNot Nothing Then value = item.DataValue : Return True
                If text = "" Then value = DBNull.Value : Return True
                If col.Style = ColumnStyle.DropDownList OrElse col.Style = ColumnStyle.DropDownValidate Then Return False
            End If
            Dim dateEditor As Object = cell.EditorComponent
            If dateEditor IsNot Nothing AndAlso dateEditor.GetType().Name.Contains("Date") Then
                If text.Trim() = "" Then value = "" : Return True
                Dim d As DateTime
                If Not ParseDate(text, EditorFormat(dateEditor), d) Then Return False
                value = d.ToString(If(EditorFormat(dateEditor), "d"))
                Return True
            End If
            If text = "" Then value = DBNull.Value : Return True
            If col.IsDate Then
                Dim d As DateTime
                If Not ParseDate(text, col.Format, d) Then Return False
                value = d
            Else
                value = text
            End If
            Try
                value = col.ConvertValue(value)
            Catch ex As Exception
                Return False
            End Try
            If col.IsNumeric Then
                Dim n As Double = Convert.ToDouble(value)
                If (col.Style = ColumnStyle.IntegerNonNegative OrElse col.Style = ColumnStyle.DoubleNonNegative OrElse col.Style = ColumnStyle.CurrencyNonNegative) AndAlso n < 0 Then Return False
                If (col.Style = ColumnStyle.IntegerPositive OrElse col.Style = ColumnStyle.DoublePositive OrElse col.Style = ColumnStyle.CurrencyPositive) AndAlso n <= 0 Then Return False
                If (col.Style = ColumnStyle.Integer OrElse col.Style = ColumnStyle.IntegerNonNegative OrElse col.Style = ColumnStyle.IntegerPositive) AndAlso n <> Math.Floor(n) Then Return False
                If col.MinValue IsNot Nothing AndAlso Not IsDBNull(col.MinValue) AndAlso n < Convert.ToDouble(col.MinValue) Then Return False
                If col.MaxValue IsNot Nothing AndAlso Not IsDBNull(col.MaxValue) AndAlso n > Convert.ToDouble(col.MaxValue) Then Return False
            End If
            Return True
        End Function

        Private Shared Function EditorFormat(editor As Object) As String
            Try
                Dim f As String = Convert.ToString(CallByName(editor, "FormatString", CallType.Get))
                Return If(f = "", Nothing, f)
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function ParseDate(text As String, format As String, ByRef d As DateTime) As Boolean
            text = text.Trim()
            If Not String.IsNullOrEmpty(format) Then
                Dim loose As String = format.Replace("dd", "d").Replace("MM", "M")
                If DateTime.TryParseExact(text, {format, loose}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return True
                If format.StartsWith("d", StringComparison.OrdinalIgnoreCase) Then Return False
            End If
            Return DateTime.TryParse(text, d)
        End Function

        ''' <summary>Text the editor starts with for a cell.</summary>
        Private Function EditText(cell As UltraGridCell) As String
            Dim v As Object = cell.Value
            If cell.Row.IsFilterRow Then Return If(IsDBNull(v), "", Convert.ToString(v))
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If cell.Column.ValueList IsNot Nothing Then Return cell.Column.ValueList.TextOf(v)
            If TypeOf v Is DateTime Then
                Dim d As DateTime = CDate(v)
                If Not String.IsNullOrEmpty(cell.Column.Format) Then Return d.ToString(cell.Column.Format)
                Return If(d.TimeOfDay = TimeSpan.Zero, d.ToShortDateString(), d.ToString())
            End If
            Return Convert.ToString(v)
        End Function

        ''' <summary>Puts the active cell into edit mode with an editor over it.</summary>
        Private Function EnterEditMode(Optional dropDown As Boolean = False) As Boolean
            Dim cell As UltraGridCell = mActiveCell
            If cell Is Nothing Then Return False
            If mEditCell Is cell Then Return True
            If Not cell.CanEnterEditMode Then Return False
            If cell.Column.IsCheckBox AndAlso Not cell.Row.IsFilterRow Then Return False
            Dim ce As New CancelEventArgs()
            RaiseEvent BeforeEnterEditMode(Me, ce)
            If ce.Cancel Then Return False
            Dim col As UltraGridColumn = cell.Column
            mEditCell = cell
            If col.ValueList IsNot Nothing AndAlso Not cell.Row.IsFilterRow Then
                mCombo.Load(col.ValueList, If(col.Style = ColumnStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown), EditText(cell))
                mEditControl = mCombo
            Else
                mTextBox.Load(EditText(cell), col.MaxLength, col.CharacterCasing)
                mEditControl = mTextBox
            End If
            PlaceEditor()
            RequestRepaint()
            RaiseEvent AfterEnterEditMode(Me, EventArgs.Empty)
            If dropDown AndAlso mEditControl Is mCombo Then DropDownList()
            Return True
        End Function

        ''' <summary>A cell edited with a date editor: picks its date from a calendar dropped down below it.</summary>
        Private Sub DropDownCalendar()
            If Not EnterEditMode() OrElse mEditControl IsNot mTextBox Then Return
            Dim format As String = If(CType(mEditCell.EditorComponent, UltraWinEditors.UltraDateTimeEditor).FormatString, "d")
            If mCalDrop Is Nothing Then
                mCalDrop = New ToolStripDropDown With {.Padding = Padding.Empty}
                mCalDrop.Items.Add(New ToolStripControlHost(mCalendar) With {.Padding = Padding.Empty, .Margin = Padding.Empty})
                AddHandler mCalendar.DateSelected, Sub(s, a)
                                                       mCalDrop.Close()
                                                       If mEditControl Is mTextBox Then mTextBox.Text = a.Start.ToString(mCalFormat, Globalization.CultureInfo.InvariantCulture)
                                                   End Sub
                AddHandler mCalDrop.Closed, Sub(s, a) BeginInvoke(New MethodInvoker(AddressOf CalendarClosed))
            End If
            mCalFormat = format
            Dim d As DateTime
            If ParseDate(mTextBox.Text, format, d) Then mCalendar.SetDate(d)
            mCalDrop.Show(mTextBox.PointToScreen(New Point(0, mTextBox.Height)))
        End Sub

        ' The keyboard comes back to the cell's editor once the calendar is closed (Mono's drop-down
        ' keeps the keyboard after Close until it is told it is no longer keyboard-active).
        Private Sub CalendarClosed()
            GetType(ToolStrip).GetProperty("KeyboardActive", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.SetValue(mCalDrop, False, Nothing)
            If mEditControl IsNot Nothing Then mEditControl.Focus()
        End Sub

        ''' <summary>Opens the value list of the cell being edited (BeforeCellListDropDown may cancel).</summary>
        Friend Sub DropDownList()
            If mEditCell Is Nothing OrElse mEditControl IsNot mCombo Then Return
            Dim e As New CancelableCellEventArgs(mEditCell)
            RaiseEvent BeforeCellListDropDown(Me, e)
            If e.Cancel Then Return
            If mCombo.IsHandleCreated AndAlso mCombo.Visible Then mCombo.DroppedDown = True
        End Sub

        Friend Function CanDropDown() As Boolean
            If mEditCell Is Nothing Then Return False
            Dim e As New CancelableCellEventArgs(mEditCell)
            RaiseEvent BeforeCellListDropDown(Me, e)
            Return Not e.Cancel
        End Function

        ''' <summary>Lays the editor over the cell when the grid is on screen.</summary>
        Private Sub PlaceEditor()
            If mEditControl Is Nothing Then Return
            If Not View.IsHandleCreated OrElse Not Visible Then
                If mEditControl.Parent IsNot Nothing Then mEditControl.Parent.Controls.Remove(mEditControl)
                Return
            End If
            SyncNow()
            Dim r As Integer = mVisibleRows.IndexOf(mEditCell.Row)
            Dim c As Integer = mVisibleCols.IndexOf(mEditCell.Column)
            If r < 0 OrElse c < 0 Then Return
            Try
                ScrollIntoView(r, c)
                Dim rect As Rectangle = View.GetCellDisplayRectangle(c, r, False)
                If rect.Width <= 0 Then Return
                If mEditControl.Parent IsNot Me Then Controls.Add(mEditControl)
                mEditControl.Font = View.Font
                mEditControl.Bounds = New Rectangle(rect.X + View.Left, rect.Y + View.Top, rect.Width - 1, Math.Max(rect.Height - 1, mEditControl.PreferredSize.Height))
                mEditControl.Visible = True
                mEditControl.BringToFront()
                If ContainsFocus OrElse View.Focused Then mEditControl.Focus()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Leaves edit mode. Without cancel the text is stored (BeforeExitEditMode, CellDataError and
        ''' BeforeCellUpdate may keep the cell in edit mode). Returns False while still editing.
        ''' </summary>
        Friend Function ExitEditMode(cancel As Boolean, force As Boolean) As Boolean
            Dim cell As UltraGridCell = mEditCell
            If cell Is Nothing Then Return True
            ' Moving away while the cell's own update runs (from BeforeCellUpdate) drops the edit.
            If cell Is mExitingCell Then
                CloseEditor()
                Return True
            End If
            Dim be As New BeforeExitEditModeEventArgs(force, cancel)
            RaiseEvent BeforeExitEditMode(Me, be)
            If mEditCell IsNot cell Then Return True
            If be.Cancel AndAlso Not force Then Return False
            If Not cancel Then
                Dim text As String = EditorText
                Dim value As Object = Nothing
                If Not TryParse(cell, text, value) Then
                    Dim de As New CellDataErrorEventArgs(force)
                    RaiseEvent CellDataError(Me, de)
                    If mEditCell IsNot cell Then Return True
                    If de.RaiseErrorEvent Then
                        Dim ee As New ErrorEventArgs("Unable to update the data value: the value entered is not valid for " & cell.Column.Header.Caption & ".", ErrorType.Data, Nothing)
                        RaiseEvent [Error](Me, ee)
                        If Not ee.Cancel Then MessageBox.Show(ee.ErrorText, "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    If mEditCell IsNot cell Then Return True
                    If de.StayInEditMode AndAlso Not de.RestoreOriginalValue AndAlso Not force Then Return False
                Else
                    Dim oldValue As Object = cell.Value
                    Dim oldText As String = EditText(cell)
                    If text <> oldText OrElse Not ValueList.SameValue(oldValue, value) AndAlso Not cell.Row.IsFilterRow Then
                        mExitingCell = cell
                        Dim ok As Boolean
                        Try
                            ok = UpdateCellValue(cell, value, False)
                        Finally
                            mExitingCell = Nothing
                        End Try
                        If mEditCell IsNot cell Then Return True
                        If Not ok AndAlso Not force Then Return False
                    End If
                End If
            End If
            CloseEditor()
            RaiseEvent AfterExitEditMode(Me, EventArgs.Empty)
            Return True
        End Function

        Private Sub CloseEditor()
            Dim c As Control = mEditControl
            mEditCell = Nothing
            mEditControl = Nothing
            If c IsNot Nothing Then
                Dim hadFocus As Boolean = c.Focused
                c.Visible = False
                If c.Parent IsNot Nothing Then c.Parent.Controls.Remove(c)
                If hadFocus Then View.Focus()
            End If
            RequestRepaint()
        End Sub

        ''' <summary>Called as the editor's text changes: a filter cell filters at once.</summary>
        Friend Sub EditorTextChanged()
            If mEditCell Is Nothing OrElse Not mEditCell.Row.IsFilterRow Then Return
            Dim trig As FilterEvaluationTrigger = Band.Resolve(Function(o) o.FilterEvaluationTrigger, FilterEvaluationTrigger.OnCellValueChange)
            If trig = FilterEvaluationTrigger.OnCellValueChange Then mEditCell.Row.StoreValue(mEditCell.Column, EditorText)
        End Sub

        ''' <summary>
        ''' Stores a value in a cell through BeforeCellUpdate (which may cancel) and AfterCellUpdate.
        ''' </summary>
        Friend Function UpdateCellValue(cell As UltraGridCell, value As Object, fromCode As Boolean) As Boolean
            If cell.Row.IsFilterRow Then
                cell.Row.StoreValue(cell.Column, value)
                Return True
            End If
            If fromCode AndAlso mEditCell Is cell Then CloseEditor()
            Dim newValue As Object = cell.Column.ConvertValue(value)
            ' Code that sets the value a cell already has changes nothing and raises no events.
            If fromCode AndAlso Object.Equals(newValue, cell.Value) Then Return True
            Dim e As New BeforeCellUpdateEventArgs(cell, newValue)
            RaiseEvent BeforeCellUpdate(Me, e)
            If e.Cancel Then Return False
            cell.Row.StoreValue(cell.Column, newValue)
            RequestRepaint()
            RaiseEvent AfterCellUpdate(Me, New CellEventArgs(cell))
            Return True
        End Function

        ''' <summary>Commits pending edits (the active cell's editor and the rows' changes).</summary>
        Public Sub UpdateData()
            If mEditCell IsNot Nothing Then ExitEditMode(False, False)
            For Each r As UltraGridRow In mRows.List
                r.Update()
            Next
        End Sub

        ' ------------------------------------------------------------ actions

        Friend Function VisibleRows() As List(Of UltraGridRow)
            Dim l As New List(Of UltraGridRow)
            If FilterRowShown Then l.Add(mRows.FilterRow)
            For Each r As UltraGridRow In mRows.List
                If r.IsVisible Then l.Add(r)
            Next
            Return l
        End Function

        Friend Function VisibleColumns() As List(Of UltraGridColumn)
            Return Band.OrderedColumns().Where(Function(c) Not c.Hidden).ToList()
        End Function

        ''' <summary>The filter row shows when row filtering is allowed.</summary>
        Friend ReadOnly Property FilterRowShown As Boolean
            Get
                Return Band.Resolve(Function(o) o.AllowRowFiltering, DefaultableBoolean.False) = DefaultableBoolean.True
            End Get
        End Property

        Private Function RowStep(fromRow As UltraGridRow, delta As Integer) As UltraGridRow
            Dim rows As List(Of UltraGridRow) = VisibleRows()
            If rows.Count = 0 Then Return Nothing
            Dim i As Integer = If(fromRow Is Nothing, -1, rows.IndexOf(fromRow))
            If i < 0 Then Return If(delta > 0, rows(0), Nothing)
            i += delta
            If i < 0 OrElse i >= rows.Count Then
                If Math.Abs(delta) = 1 Then Return Nothing
                i = Math.Max(0, Math.Min(rows.Count - 1, i))
            End If
            Return rows(i)
        End Function

        Private Function CellStep(delta As Integer, byTab As Boolean) As UltraGridCell
            Dim cols As List(Of UltraGridColumn) = VisibleColumns()
            If byTab Then cols = cols.Where(Function(c) c.TabStop).ToList()
            If cols.Count = 0 Then Return Nothing
            Dim row As UltraGridRow = mActiveRow
            If row Is Nothing Then row = RowStep(Nothing, 1)
            If row Is Nothing Then Return Nothing
            Dim i As Integer = If(mActiveCell Is Nothing, -1, cols.IndexOf(mActiveCell.Column))
            If mActiveCell Is Nothing AndAlso delta < 0 Then i = cols.Count
            i += delta
            If i >= 0 AndAlso i < cols.Count Then Return row.Cells(cols(i))
            If Not byTab Then Return Nothing
            Dim other As UltraGridRow = RowStep(row, If(delta > 0, 1, -1))
            If other Is Nothing Then Return Nothing
            Return other.Cells(cols(If(delta > 0, 0, cols.Count - 1)))
        End Function

        ''' <summary>Does what a key of the grid does. Returns True when the action was done.</summary>
        Public Function PerformAction(action As UltraGridAction) As Boolean
            Return PerformAction(action, False, False)
        End Function

        ''' <summary>
        ''' Shift and control are ignored in this stub. In Infragistics the action is done as if
        ''' those modifier keys were held.
        ''' </summary>
        Public Function PerformAction(action As UltraGridAction, shift As Boolean, control As Boolean) As Boolean
            Dim before As UltraGridCell = mActiveCell
            Dim beforeRow As UltraGridRow = mActiveRow
            Select Case action
                Case UltraGridAction.EnterEditMode
                    Return EnterEditMode()
                Case UltraGridAction.EnterEditModeAndDropdown
                    Return EnterEditMode(True)
                Case UltraGridAction.ExitEditMode
                    Return ExitEditMode(False, False)
                Case UltraGridAction.ToggleEditMode
                    If mEditCell IsNot Nothing Then Return ExitEditMode(False, False)
                    Return EnterEditMode()
                Case UltraGridAction.ToggleDropdown
                    If mEditCell Is Nothing Then Return EnterEditMode(True)
                    If mEditControl Is mCombo Then
                        If mCombo.DroppedDown Then mCombo.DroppedDown = False Else DropDownList()
                    End If
                    Return True
                Case UltraGridAction.ExitEditModeAndDropdown
                    Return ExitEditMode(False, False)
                Case UltraGridAction.UndoCell
                    If mEditCell IsNot Nothing Then Return ExitEditMode(True, False)
                    If mActiveCell IsNot Nothing AndAlso mActiveCell.Row.Originals IsNot Nothing AndAlso mActiveCell.Row.Originals.ContainsKey(mActiveCell.Column) Then
                        Return UpdateCellValue(mActiveCell, mActiveCell.Row.Originals(mActiveCell.Column), True)
                    End If
                    Return False
                Case UltraGridAction.ToggleCheckbox
                    If mActiveCell Is Nothing OrElse Not mActiveCell.Column.IsCheckBox OrElse Not mActiveCell.CanEnterEditMode Then Return False
                    ToggleCheck(mActiveCell)
                    Return True
                Case UltraGridAction.AboveCell, UltraGridAction.BelowCell, UltraGridAction.BelowCellIntoEditMode, UltraGridAction.AboveCellIntoEditMode
                    Dim up As Boolean = action = UltraGridAction.AboveCell OrElse action = UltraGridAction.AboveCellIntoEditMode
                    ' With a row but no cell active (or nothing active), the key moves by rows.
                    If mActiveCell Is Nothing Then
                        MoveToRow(RowStep(mActiveRow, If(up, -1, 1)))
                        Return mActiveRow IsNot beforeRow
                    End If
                    Dim r As UltraGridRow = RowStep(mActiveCell.Row, If(up, -1, 1))
                    If r Is Nothing Then Return False
                    MoveTo(r.Cells(mActiveCell.Column))
                    If action = UltraGridAction.BelowCellIntoEditMode OrElse action = UltraGridAction.AboveCellIntoEditMode Then EnterEditMode()
                Case UltraGridAction.NextRow, UltraGridAction.PrevRow
                    Dim r As UltraGridRow = RowStep(mActiveRow, If(action = UltraGridAction.NextRow, 1, -1))
                    If r Is Nothing Then Return False
                    MoveToRow(r)
                Case UltraGridAction.PageDownCell, UltraGridAction.PageUpCell
                    Dim pageRows As Integer = Math.Max(1, View.DisplayedRowCount(False) - 1)
                    Dim r As UltraGridRow = RowStep(mActiveRow, If(action = UltraGridAction.PageDownCell, pageRows, -pageRows))
                    If r Is Nothing Then Return False
                    MoveToRow(r)
                Case UltraGridAction.FirstRowInGrid, UltraGridAction.LastRowInGrid
                    Dim rows As List(Of UltraGridRow) = VisibleRows().Where(Function(x) Not x.IsFilterRow).ToList()
                    If rows.Count = 0 Then Return False
                    MoveToRow(If(action = UltraGridAction.FirstRowInGrid, rows(0), rows(rows.Count - 1)))
                Case UltraGridAction.NextCell, UltraGridAction.PrevCell, UltraGridAction.NextCellByTab, UltraGridAction.PrevCellByTab
                    Dim byTab As Boolean = action = UltraGridAction.NextCellByTab OrElse action = UltraGridAction.PrevCellByTab
                    Dim c As UltraGridCell = CellStep(If(action = UltraGridAction.NextCell OrElse action = UltraGridAction.NextCellByTab, 1, -1), byTab)
                    If c Is Nothing Then Return False
                    MoveTo(c)
                Case UltraGridAction.FirstCellInRow, UltraGridAction.LastCellInRow
                    Dim cols As List(Of UltraGridColumn) = VisibleColumns()
                    If mActiveRow Is Nothing OrElse cols.Count = 0 Then Return False
                    MoveTo(mActiveRow.Cells(If(action = UltraGridAction.FirstCellInRow, cols(0), cols(cols.Count - 1))))
            End Select
            Return mActiveCell IsNot before OrElse mActiveRow IsNot beforeRow
        End Function

        Friend Sub ToggleCheck(cell As UltraGridCell)
            Dim v As Object = cell.Value
            Dim now As Boolean = UltraGridColumn.IsTrue(v)
            If cell.Column.DataType Is GetType(Boolean) Then
                UpdateCellValue(cell, Not now, False)
            ElseIf cell.Column.DataType Is GetType(String) Then
                UpdateCellValue(cell, If(now, "0", "1"), False)
            Else
                UpdateCellValue(cell, If(now, 0, 1), False)
            End If
        End Sub

        ' ------------------------------------------------------------ sort and filter

        ''' <summary>Orders the rows by the band's sorted columns.</summary>
        Friend Sub ApplySort()
            Dim cols As New List(Of UltraGridColumn)
            For Each c As UltraGridColumn In Band.SortedColumns
                cols.Add(c)
            Next
            If cols.Count > 0 Then
                Dim order As New Dictionary(Of UltraGridRow, Integer)
                For i As Integer = 0 To mRows.List.Count - 1
                    order(mRows.List(i)) = i
                Next
                Dim sorted As List(Of UltraGridRow) = mRows.List.ToList()
                sorted.Sort(New RowSorter(cols, order))
                mRows.List = sorted
            End If
            RequestSync(True)
        End Sub

        ''' <summary>The user clicked a header: sort by it if the header click sorts.</summary>
        Private Sub HeaderClicked(col As UltraGridColumn, shift As Boolean)
            Dim act As HeaderClickAction = Band.Resolve(Function(o) o.HeaderClickAction, HeaderClickAction.Default)
            If act <> HeaderClickAction.SortSingle AndAlso act <> HeaderClickAction.SortMulti Then Return
            If Not ExitEditMode(False, False) Then Return
            Dim be As New BeforeSortChangeEventArgs(Band)
            RaiseEvent BeforeSortChange(Me, be)
            If be.Cancel Then Return
            Dim desc As Boolean = col.SortIndicator = SortIndicator.Ascending
            If act = HeaderClickAction.SortSingle OrElse Not shift Then
                For Each c As UltraGridColumn In Band.SortedColumns
                    If c IsNot col Then c.SortIndicatorValue = SortIndicator.None
                Next
                Band.SortedColumns.ClearKeep(col)
            End If
            Band.SortedColumns.Add(col, desc)
            RaiseEvent AfterSortChange(Me, New BandEventArgs(Band))
        End Sub

        ''' <summary>Called when filter conditions change: filters rows again.</summary>
        Friend Sub FiltersChanged()
            mRows.ApplyFilters()
            ' Between BeginUpdate and EndUpdate a row filtered out stays active until the update ends.
            If mUpdating = 0 Then DropHiddenActiveRow()
            RequestSync(False)
        End Sub

        Private Sub DropHiddenActiveRow()
            If mActiveRow IsNot Nothing AndAlso Not mActiveRow.IsVisible AndAlso Not mActiveRow.IsFilterRow Then
                mActiveRow = Nothing
                mActiveCell = Nothing
            End If
        End Sub

        ' ------------------------------------------------------------ updating the view

        Public Sub BeginUpdate()
            mUpdating += 1
        End Sub

        Public Sub EndUpdate()
            EndUpdate(True)
        End Sub

        ''' <summary>
        ''' Invalidate is ignored here, and the view is always resynced once the last update ends.
        ''' In Infragistics, False leaves the grid unrepainted.
        ''' </summary>
        Public Sub EndUpdate(invalidate As Boolean)
            If mUpdating > 0 Then mUpdating -= 1
            If mUpdating = 0 Then DropHiddenActiveRow() : RequestSync(False)
        End Sub

        Public ReadOnly Property IsUpdating As Boolean
            Get
                Return mUpdating > 0
            End Get
        End Property

        ''' <summary>Asks for the view to be rebuilt from the model (soon, on the UI thread).</summary>
        Friend Sub RequestSync(columns As Boolean)
            If columns Then mNeedCols = True
            mNeedRows = True
            If mUpdating > 0 OrElse mSyncPosted OrElse Not IsHandleCreated Then Return
            mSyncPosted = True
            BeginInvoke(New MethodInvoker(AddressOf PostedSync))
        End Sub

        Friend Sub RequestRepaint()
            If mUpdating = 0 AndAlso View.IsHandleCreated Then View.Invalidate()
        End Sub

        Private Sub PostedSync()
            mSyncPosted = False
            If mUpdating = 0 Then SyncNow()
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            mNeedCols = True
            RequestSync(True)
        End Sub

        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If Visible AndAlso IsHandleCreated Then SyncNow()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            RequestSync(True)
        End Sub

        ''' <summary>Rebuilds the DataGridView's columns and rows from the model if needed.</summary>
        Friend Sub SyncNow()
            If mSyncing OrElse Not (mNeedCols OrElse mNeedRows) Then Return
            mSyncing = True
            Try
                If mNeedCols Then BuildColumns()
                mNeedCols = False
                mNeedRows = False
                mVisibleRows = VisibleRows()
                If View.RowCount <> mVisibleRows.Count Then
                    View.RowCount = 0
                    View.RowCount = mVisibleRows.Count
                End If
                Dim h As Integer = Band.Resolve(Function(o) o.DefaultRowHeight, 0)
                If h > 0 Then View.RowTemplate.Height = h
                ShowActiveCore()
                View.Invalidate()
            Catch ex As Exception
                Debug.WriteLine("UltraGrid sync: " & ex.ToString())
            Finally
                mSyncing = False
            End Try
            If mEditCell IsNot Nothing Then PlaceEditor()
        End Sub

        Private Sub BuildColumns()
            mVisibleCols = VisibleColumns()
            View.Columns.Clear()
            Dim baseFont As Font = Font
            Dim cellStyle As New DataGridViewCellStyle()
            cellStyle.Font = baseFont
            Band.ApplyAppearance(Function(o) o.CellAppearance, cellStyle, baseFont)
            View.DefaultCellStyle.Font = cellStyle.Font
            Dim hs As New DataGridViewCellStyle()
            hs.Font = New Font(baseFont, FontStyle.Bold)
            Band.ApplyAppearance(Function(o) o.HeaderAppearance, hs, baseFont)
            View.EnableHeadersVisualStyles = False
            View.ColumnHeadersDefaultCellStyle.BackColor = If(hs.BackColor.IsEmpty, SystemColors.Control, hs.BackColor)
            View.ColumnHeadersDefaultCellStyle.ForeColor = If(hs.ForeColor.IsEmpty, SystemColors.ControlText, hs.ForeColor)
            View.ColumnHeadersDefaultCellStyle.Font = hs.Font
            View.ColumnHeadersDefaultCellStyle.Alignment = hs.Alignment
            View.ColumnHeadersVisible = Band.ColHeadersVisible
            View.RowHeadersVisible = Band.Resolve(Function(o) o.RowSelectors, DefaultableBoolean.Default) = DefaultableBoolean.True
            View.RowHeadersWidth = 40
            View.MultiSelect = True
            Dim fit As Boolean = mLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns
            For i As Integer = 0 To mVisibleCols.Count - 1
                Dim c As UltraGridColumn = mVisibleCols(i)
                Dim dc As DataGridViewColumn
                If c.IsCheckBox Then
                    dc = New DataGridViewCheckBoxColumn()
                Else
                    dc = New DataGridViewTextBoxColumn()
                End If
                dc.Name = c.Key
                dc.HeaderText = c.Header.Caption
                dc.Width = c.Width
                dc.SortMode = DataGridViewColumnSortMode.Programmatic
                dc.Frozen = c.Header.Fixed
                If fit Then
                    dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    dc.FillWeight = Math.Max(1, c.Width)
                ElseIf mLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn AndAlso i = mVisibleCols.Count - 1 Then
                    dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If
                View.Columns.Add(dc)
                If c.SortIndicator = SortIndicator.Ascending Then dc.HeaderCell.SortGlyphDirection = SortOrder.Ascending
                If c.SortIndicator = SortIndicator.Descending Then dc.HeaderCell.SortGlyphDirection = SortOrder.Descending
            Next
        End Sub

        ''' <summary>Shows the active cell in the view as its current cell.</summary>
        Private Sub ShowActive()
            If mSyncing OrElse mUpdating > 0 OrElse Not View.IsHandleCreated Then Return
            If mNeedRows OrElse mNeedCols Then
                SyncNow()
            Else
                mSyncing = True
                Try
                    ShowActiveCore()
                Finally
                    mSyncing = False
                End Try
            End If
            View.Invalidate()
        End Sub

        Private Sub ShowActiveCore()
            If Not View.IsHandleCreated Then Return
            Dim r As Integer = If(mActiveRow Is Nothing, -1, mVisibleRows.IndexOf(mActiveRow))
            Dim c As Integer = If(mActiveCell Is Nothing, -1, mVisibleCols.IndexOf(mActiveCell.Column))
            If r >= 0 AndAlso c < 0 AndAlso mVisibleCols.Count > 0 Then c = 0
            Try
                If r >= 0 AndAlso c >= 0 Then
                    If View.CurrentCell Is Nothing OrElse View.CurrentCell.RowIndex <> r OrElse View.CurrentCell.ColumnIndex <> c Then
                        View.CurrentCell = View.Rows(r).Cells(c)
                    End If
                    ScrollIntoView(r, c)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub ScrollIntoView(r As Integer, c As Integer)
            If r < 0 OrElse r >= View.RowCount Then Return
            Dim shown As Integer = Math.Max(1, View.DisplayedRowCount(False))
            If r < View.FirstDisplayedScrollingRowIndex Then
                View.FirstDisplayedScrollingRowIndex = r
            ElseIf r >= View.FirstDisplayedScrollingRowIndex + shown Then
                View.FirstDisplayedScrollingRowIndex = Math.Max(0, r - shown + 1)
            End If
        End Sub

        Friend Sub ScrollColumnIntoView(column As UltraGridColumn)
            SyncNow()
            Dim c As Integer = mVisibleCols.IndexOf(column)
            If c < 0 OrElse Not View.IsHandleCreated Then Return
            Try
                If Not View.Columns(c).Frozen Then View.FirstDisplayedScrollingColumnIndex = c
            Catch ex As Exception
            End Try
        End Sub

        ' ------------------------------------------------------------ view callbacks

        Friend ReadOnly Property RowHeight As Integer
            Get
                Dim h As Integer = Band.Resolve(Function(o) o.DefaultRowHeight, 0)
                Return If(h > 0, h, View.RowTemplate.Height)
            End Get
        End Property

        Friend Function ViewRow(index As Integer) As UltraGridRow
            If index < 0 OrElse index >= mVisibleRows.Count Then Return Nothing
            Return mVisibleRows(index)
        End Function

        Friend Function ViewColumn(index As Integer) As UltraGridColumn
            If index < 0 OrElse index >= mVisibleCols.Count Then Return Nothing
            Return mVisibleCols(index)
        End Function

        Friend Function ViewValue(rowIndex As Integer, colIndex As Integer) As Object
            Dim r As UltraGridRow = ViewRow(rowIndex)
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If r Is Nothing OrElse c Is Nothing Then Return Nothing
            Dim v As Object = r.Cells(c).Value
            If c.IsCheckBox AndAlso Not r.IsFilterRow Then Return UltraGridColumn.IsTrue(v)
            If r.IsFilterRow Then Return If(IsDBNull(v), "", Convert.ToString(v))
            Return c.FormatValue(v)
        End Function

        ''' <summary>Gives a cell its colours, font and alignment from the appearances.</summary>
        Friend Sub FormatViewCell(rowIndex As Integer, colIndex As Integer, style As DataGridViewCellStyle)
            Dim r As UltraGridRow = ViewRow(rowIndex)
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If r Is Nothing OrElse c Is Nothing Then Return
            Dim baseFont As Font = If(style.Font, Font)
            mLayout.Appearance.ApplyTo(style, baseFont)
            Dim bnd As UltraGridBand = Band
            If r.IsFilterRow Then
                bnd.ApplyAppearance(Function(o) o.FilterRowAppearance, style, baseFont)
                bnd.ApplyAppearance(Function(o) o.FilterCellAppearance, style, baseFont)
            Else
                bnd.ApplyAppearance(Function(o) o.RowAppearance, style, baseFont)
                If rowIndex Mod 2 = If(FilterRowShown, 0, 1) Then bnd.ApplyAppearance(Function(o) o.RowAlternateAppearance, style, baseFont)
                bnd.ApplyAppearance(Function(o) o.CellAppearance, style, baseFont)
                c.CellAppearance.ApplyTo(style, baseFont)
                If r.HasAppearance Then r.Appearance.ApplyTo(style, baseFont)
                Dim cell As UltraGridCell = r.Cells(c)
                If cell.HasAppearance Then cell.Appearance.ApplyTo(style, baseFont)
                If cell.ResolvedActivation = Activation.Disabled Then style.ForeColor = SystemColors.GrayText
                If r Is mActiveRow Then
                    bnd.ApplyAppearance(Function(o) o.ActiveRowAppearance, style, baseFont)
                    bnd.ApplyAppearance(Function(o) o.ActiveRowCellAppearance, style, baseFont)
                End If
                If mSelected.Rows.List.Contains(r) OrElse mSelected.Cells.List.Contains(cell) Then
                    style.BackColor = SystemColors.Highlight
                    style.ForeColor = SystemColors.HighlightText
                End If
            End If
            If mActiveCell IsNot Nothing AndAlso mActiveCell.Row Is r AndAlso mActiveCell.Column Is c Then
                bnd.ApplyAppearance(Function(o) o.ActiveCellAppearance, style, baseFont)
            End If
            If style.BackColor.IsEmpty OrElse style.BackColor.A = 0 Then style.BackColor = Color.White
            If style.ForeColor.IsEmpty Then style.ForeColor = Color.Black
            style.SelectionBackColor = style.BackColor
            style.SelectionForeColor = style.ForeColor
            If c.IsNumeric AndAlso c.CellAppearance.TextHAlign = HAlign.Default AndAlso Not r.IsFilterRow Then
                style.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
        End Sub

        Friend Sub ViewCellMouseDown(rowIndex As Integer, colIndex As Integer, e As MouseEventArgs)
            Dim r As UltraGridRow = ViewRow(rowIndex)
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If r Is Nothing OrElse c Is Nothing Then Return
            Dim cell As UltraGridCell = r.Cells(c)
            If e.Button <> MouseButtons.Left Then
                If mActiveCell IsNot cell Then MoveTo(cell)
                Return
            End If
            Dim wasActive As Boolean = mActiveCell Is cell
            If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso mActiveCell IsNot Nothing AndAlso Not r.IsFilterRow Then
                Dim l As New List(Of UltraGridCell)(mSelected.Cells.List)
                If l.Contains(cell) Then l.Remove(cell) Else l.Add(cell)
                ActiveCell = cell
                ChangeSelection(l)
            ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso mActiveCell IsNot Nothing AndAlso Not r.IsFilterRow Then
                Dim rows As List(Of UltraGridRow) = VisibleRows()
                Dim cols As List(Of UltraGridColumn) = VisibleColumns()
                Dim r1 As Integer = rows.IndexOf(mActiveCell.Row), r2 As Integer = rows.IndexOf(r)
                Dim c1 As Integer = cols.IndexOf(mActiveCell.Column), c2 As Integer = cols.IndexOf(c)
                Dim l As New List(Of UltraGridCell)
                For i As Integer = Math.Min(r1, r2) To Math.Max(r1, r2)
                    If rows(i).IsFilterRow Then Continue For
                    For j As Integer = Math.Min(c1, c2) To Math.Max(c1, c2)
                        l.Add(rows(i).Cells(cols(j)))
                    Next
                Next
                ChangeSelection(l)
            Else
                MoveTo(cell)
            End If
            If mActiveCell IsNot cell Then Return
            If c.IsCheckBox AndAlso Not r.IsFilterRow Then
                If cell.CanEnterEditMode Then ToggleCheck(cell)
                Return
            End If
            Dim act As CellClickAction = Band.Resolve(Function(o) o.CellClickAction, CellClickAction.Edit)
            If r.IsFilterRow OrElse act = CellClickAction.Edit OrElse act = CellClickAction.EditAndSelectText OrElse (wasActive AndAlso c.ValueList IsNot Nothing) Then
                If EnterEditMode(c.ValueList IsNot Nothing AndAlso wasActive) AndAlso act = CellClickAction.EditAndSelectText Then mTextBox.SelectAll()
            End If
        End Sub

        Friend Sub ViewCellDoubleClick(rowIndex As Integer, colIndex As Integer)
            Dim r As UltraGridRow = ViewRow(rowIndex)
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If r Is Nothing Then Return
            If c IsNot Nothing Then RaiseEvent DoubleClickCell(Me, New DoubleClickCellEventArgs(r.Cells(c)))
            RaiseEvent DoubleClickRow(Me, New DoubleClickRowEventArgs(r))
        End Sub

        Friend Sub ViewHeaderClick(colIndex As Integer)
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If c IsNot Nothing Then HeaderClicked(c, (Control.ModifierKeys And Keys.Shift) = Keys.Shift)
        End Sub

        Friend Sub ViewTopLeftClick()
            If Band.Resolve(Function(o) o.RowSelectorHeaderStyle, RowSelectorHeaderStyle.Default) = RowSelectorHeaderStyle.ColumnChooserButton Then ShowColumnChooser()
        End Sub

        Friend Sub ViewColumnWidthChanged(colIndex As Integer, width As Integer)
            If mSyncing Then Return
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If c Is Nothing OrElse c.Width = width Then Return
            Dim e As New BeforeColPosChangedEventArgs(PosChanged.Sized, {c.Header})
            RaiseEvent BeforeColPosChanged(Me, e)
            If e.Cancel Then
                RequestSync(True)
                Return
            End If
            c.SetWidthSilently(width)
            RaiseEvent AfterColPosChanged(Me, New AfterColPosChangedEventArgs(PosChanged.Sized, {c.Header}))
        End Sub

        ''' <summary>The user dragged a column to another place.</summary>
        Friend Sub ViewColumnMoved(colIndex As Integer, displayIndex As Integer)
            If mSyncing Then Return
            Dim c As UltraGridColumn = ViewColumn(colIndex)
            If c Is Nothing Then Return
            Dim e As New BeforeColPosChangedEventArgs(PosChanged.Moved, {c.Header})
            RaiseEvent BeforeColPosChanged(Me, e)
            If Not e.Cancel Then
                Dim target As UltraGridColumn = ViewColumn(displayIndex)
                If target IsNot Nothing Then c.Header.SetPosition(target.Header.VisiblePosition)
            End If
            RequestSync(True)
            If Not e.Cancel Then RaiseEvent AfterColPosChanged(Me, New AfterColPosChangedEventArgs(PosChanged.Moved, {c.Header}))
        End Sub

        ''' <summary>Lets the user tick which columns show.</summary>
        Private Sub ShowColumnChooser()
            Dim dlg As New ColumnChooserDialog()
            Dim e As New BeforeColumnChooserDisplayedEventArgs(dlg)
            RaiseEvent BeforeColumnChooserDisplayed(Me, e)
            If e.Cancel Then Return
            Dim cols As List(Of UltraGridColumn) = Band.OrderedColumns().Where(Function(c) c.ExcludeFromColumnChooser <> ExcludeFromColumnChooser.True).ToList()
            If dlg.ColumnChooserControl.ColumnDisplayOrder = ColumnDisplayOrder.Alphabetical Then
                cols = cols.OrderBy(Function(c) c.Header.Caption, StringComparer.CurrentCultureIgnoreCase).ToList()
            End If
            Using f As New Form()
                f.Text = "Column Chooser"
                f.StartPosition = FormStartPosition.CenterParent
                f.Size = New Size(260, 380)
                f.FormBorderStyle = FormBorderStyle.SizableToolWindow
                Dim list As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
                For Each c As UltraGridColumn In cols
                    list.Items.Add(c.Header.Caption, Not c.Hidden)
                Next
                AddHandler list.ItemCheck, Sub(s, a) cols(a.Index).Hidden = (a.NewValue <> CheckState.Checked)
                f.Controls.Add(list)
                f.ShowDialog(FindForm())
            End Using
        End Sub

        ' ------------------------------------------------------------ keys

        Private Function GridState() As UltraGridState
            Dim s As UltraGridState = 0
            If mActiveRow IsNot Nothing Then s = s Or UltraGridState.Row
            If mActiveRow IsNot Nothing AndAlso mActiveRow.IsFilterRow Then s = s Or UltraGridState.FilterRow
            If mActiveCell IsNot Nothing Then
                s = s Or UltraGridState.Cell
                If mActiveCell.Column.IsCheckBox Then s = s Or UltraGridState.IsCheckbox
                If mActiveCell.Column.ValueList IsNot Nothing Then s = s Or UltraGridState.HasDropdown
            End If
            If mEditCell IsNot Nothing Then s = s Or UltraGridState.InEdit
            If mEditControl Is mCombo AndAlso mCombo.DroppedDown Then s = s Or UltraGridState.IsDroppedDown
            Return s
        End Function

        ''' <summary>
        ''' A key pressed in the grid or its editor: raises KeyDown, then does the mapped action.
        ''' Returns True when the key was used.
        ''' </summary>
        Friend Function HandleKeyDown(e As KeyEventArgs) As Boolean
            OnKeyDown(e)
            If e.Handled Then Return True
            Dim special As SpecialKeys = 0
            If e.Shift Then special = special Or SpecialKeys.Shift
            If e.Control Then special = special Or SpecialKeys.Ctrl
            If e.Alt Then special = special Or SpecialKeys.Alt
            Dim state As UltraGridState = GridState()
            If e.KeyCode = Keys.Down AndAlso e.Alt AndAlso mActiveCell IsNot Nothing AndAlso mActiveCell.Column.ValueList IsNot Nothing Then
                PerformAction(UltraGridAction.ToggleDropdown)
                Return True
            End If
            If e.KeyCode = Keys.Down AndAlso e.Alt AndAlso mActiveCell IsNot Nothing AndAlso TypeOf mActiveCell.EditorComponent Is UltraWinEditors.UltraDateTimeEditor Then
                DropDownCalendar()
                Return True
            End If
            ' In a drop-down, Up and Down move through the list.
            If (state And UltraGridState.IsDroppedDown) <> 0 AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter) Then Return False
            If e.KeyCode = Keys.Enter AndAlso mEditCell IsNot Nothing AndAlso mEditCell.Row.IsFilterRow Then
                mEditCell.Row.StoreValue(mEditCell.Column, EditorText)
            End If
            Dim m As GridKeyActionMapping = mKeyMappings.Find(e.KeyCode, state, special)
            If m Is Nothing Then Return False
            PerformAction(m.ActionCode)
            Return True
        End Function

        Friend Sub HandleKeyPress(e As KeyPressEventArgs)
            Dim wasEditing As Boolean = mEditCell IsNot Nothing
            OnKeyPress(e)
            If e.Handled Then Return
            ' An editor that a KeyPress handler opened takes the key that opened it.
            If Not wasEditing AndAlso mEditControl Is mTextBox AndAlso mEditCell IsNot Nothing AndAlso Not Char.IsControl(e.KeyChar) Then
                mTextBox.SelectedText = e.KeyChar
                e.Handled = True
            End If
            If mEditCell IsNot Nothing Then Return
            ' Typing on a cell that is not being edited starts editing with that character.
            If Char.IsControl(e.KeyChar) OrElse mActiveCell Is Nothing Then Return
            If mActiveCell.Column.IsCheckBox Then Return
            If Not EnterEditMode() Then Return
            If mEditControl Is mTextBox Then
                mTextBox.Text = e.KeyChar
                mTextBox.SelectionStart = mTextBox.TextLength
            Else
                mCombo.SelectStartingWith(e.KeyChar)
            End If
            e.Handled = True
        End Sub

        Friend Sub HandleKeyUp(e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        Friend Sub ViewScrolled()
            If mEditCell IsNot Nothing Then PlaceEditor()
        End Sub

        Friend Sub ViewMouseClick(e As MouseEventArgs)
            OnMouseClick(e)
        End Sub

        Friend Sub ViewMouseDoubleClick(e As MouseEventArgs)
            OnMouseDoubleClick(e)
            OnDoubleClick(e)
        End Sub

        Friend Sub ViewClick(e As EventArgs)
            OnClick(e)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If mEditControl IsNot Nothing AndAlso mEditControl.Visible Then mEditControl.Focus() Else View.Focus()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            View.Bounds = ClientRectangle
        End Sub

        Public Overrides Property ContextMenu As ContextMenu
            Get
                Return MyBase.ContextMenu
            End Get
            Set(value As ContextMenu)
                MyBase.ContextMenu = value
                View.ContextMenu = value
            End Set
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso mTable IsNot Nothing Then UnhookTable(mTable)
            If disposing AndAlso mCalDrop IsNot Nothing Then mCalDrop.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class ClickCellEventArgs
        Inherits CellEventArgs
        Friend Sub New(cell As UltraGridCell)
            MyBase.New(cell)
        End Sub
    End Class

    ''' <summary>The DataGridView that draws an UltraGrid (virtual mode, read-only: edits go through the grid).</summary>
    Friend Class GridView
        Inherits DataGridView
        Private ReadOnly mGrid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            mGrid = grid
            VirtualMode = True
            [ReadOnly] = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            AllowUserToOrderColumns = True
            SelectionMode = DataGridViewSelectionMode.CellSelect
            RowHeadersVisible = False
            BackgroundColor = Color.White
            BorderStyle = BorderStyle.None
            StandardTab = False
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        End Sub

        Protected Overrides Sub OnCellValueNeeded(e As DataGridViewCellValueEventArgs)
            e.Value = mGrid.ViewValue(e.RowIndex, e.ColumnIndex)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then mGrid.FormatViewCell(e.RowIndex, e.ColumnIndex, e.CellStyle)
        End Sub

        Protected Overrides Sub OnCellMouseDown(e As DataGridViewCellMouseEventArgs)
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                mGrid.ViewCellMouseDown(e.RowIndex, e.ColumnIndex, New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta))
                Return
            End If
            MyBase.OnCellMouseDown(e)
        End Sub

        Protected Overrides Sub OnCellMouseClick(e As DataGridViewCellMouseEventArgs)
            If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 AndAlso e.Button = MouseButtons.Left Then mGrid.ViewHeaderClick(e.ColumnIndex)
            If e.RowIndex = -1 AndAlso e.ColumnIndex = -1 Then mGrid.ViewTopLeftClick()
            MyBase.OnCellMouseClick(e)
        End Sub

        Protected Overrides Sub OnCellMouseDoubleClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseDoubleClick(e)
            If e.RowIndex >= 0 Then mGrid.ViewCellDoubleClick(e.RowIndex, e.ColumnIndex)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            mGrid.ViewMouseClick(e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            mGrid.ViewClick(e)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            mGrid.ViewMouseDoubleClick(e)
        End Sub

        Protected Overrides Sub OnScroll(e As ScrollEventArgs)
            MyBase.OnScroll(e)
            mGrid.ViewScrolled()
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            If e.Column.AutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill Then mGrid.ViewColumnWidthChanged(e.Column.Index, e.Column.Width)
        End Sub

        Protected Overrides Sub OnColumnDisplayIndexChanged(e As DataGridViewColumnEventArgs)
            MyBase.OnColumnDisplayIndexChanged(e)
            mGrid.ViewColumnMoved(e.Column.Index, e.Column.DisplayIndex)
        End Sub

        Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Enter, Keys.Tab, Keys.Escape, Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If mGrid.HandleKeyDown(e) AndAlso (e.KeyCode = Keys.Tab OrElse e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape) Then e.SuppressKeyPress = True
            ' Navigation is the grid's: the view never moves its current cell by itself.
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            mGrid.HandleKeyPress(e)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            mGrid.HandleKeyUp(e)
        End Sub

        Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>The text box a cell is edited in; keys go to the grid first.</summary>
    Friend Class EditTextBox
        Inherits TextBox
        Private ReadOnly mGrid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            mGrid = grid
            BorderStyle = BorderStyle.FixedSingle
            Visible = False
        End Sub

        Friend Sub Load(text As String, maxLength As Integer, casing As CharacterCasing)
            Me.MaxLength = If(maxLength > 0, maxLength, 32767)
            Me.CharacterCasing = casing
            Me.Text = text
            SelectAll()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If Visible OrElse Parent Is Nothing Then mGrid.EditorTextChanged()
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Enter, Keys.Tab, Keys.Escape, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If mGrid.HandleKeyDown(e) Then e.Handled = True
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Tab, Keys.Escape
                    e.SuppressKeyPress = True
                    e.Handled = True
            End Select
            If Not e.Handled Then MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If e.KeyChar = vbCr OrElse e.KeyChar = vbTab OrElse e.KeyChar = ChrW(27) Then
                e.Handled = True
                Return
            End If
            mGrid.HandleKeyPress(e)
            If Not e.Handled Then MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            mGrid.HandleKeyUp(e)
            MyBase.OnKeyUp(e)
        End Sub
    End Class

    ''' <summary>The combo box a value-list cell is edited in; shows DisplayText, keys go to the grid first.</summary>
    Friend Class EditComboBox
        Inherits ComboBox
        Private ReadOnly mGrid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            mGrid = grid
            Visible = False
        End Sub

        Friend Sub Load(list As ValueList, style As ComboBoxStyle, text As String)
            DropDownStyle = style
            Items.Clear()
            For Each i As ValueListItem In list.SortedItems()
                Items.Add(i.DisplayText)
            Next
            Dim idx As Integer = -1
            For k As Integer = 0 To Items.Count - 1
                If String.Equals(CStr(Items(k)), text, StringComparison.CurrentCultureIgnoreCase) Then idx = k : Exit For
            Next
            If idx >= 0 Then
                SelectedIndex = idx
            ElseIf style <> ComboBoxStyle.DropDownList Then
                SelectedIndex = -1
                Me.Text = text
            Else
                SelectedIndex = -1
            End If
        End Sub

        ''' <summary>Picks the first item whose text starts with a typed character.</summary>
        Friend Sub SelectStartingWith(ch As Char)
            For k As Integer = 0 To Items.Count - 1
                If CStr(Items(k)).StartsWith(ch.ToString(), StringComparison.CurrentCultureIgnoreCase) Then
                    SelectedIndex = k
                    Return
                End If
            Next
            If DropDownStyle <> ComboBoxStyle.DropDownList Then
                Text = ch
                SelectionStart = 1
            End If
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            If Not mGrid.CanDropDown() Then
                BeginInvoke(New MethodInvoker(Sub() DroppedDown = False))
            End If
            MyBase.OnDropDown(e)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Enter, Keys.Tab, Keys.Escape
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If DroppedDown AndAlso (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape) Then
                DroppedDown = False
                e.Handled = True
                Return
            End If
            If mGrid.HandleKeyDown(e) Then e.Handled = True
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Tab, Keys.Escape
                    e.SuppressKeyPress = True
                    e.Handled = True
            End Select
            If Not e.Handled Then MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If e.KeyChar = vbCr OrElse e.KeyChar = vbTab OrElse e.KeyChar = ChrW(27) Then
                e.Handled = True
                Return
            End If
            mGrid.HandleKeyPress(e)
            If Not e.Handled Then MyBase.OnKeyPress(e)
        End Sub
    End Class

End Namespace
