' Handles keyboard work on the editable grid grdData: Enter navigation, a copy/paste scheme that
' moves one stored value into one column, undo of a changed cell, caret-at-end editing on F2, a
' find-column dialog, and per-character input filtering. Ctrl+C stores the value in PasteVlaue and
' the source column index in lastcolindx, and Ctrl+V reads both back, so a paste only works after
' a copy from the same column. Column rules come from the shared hashtables (hshDtype,
' hshEditable, hshDup, hshUniq, hshLock, hshCategName), keyed by category name. btnModifed toggles
' a modified-rows-only view, and its caption is read by the Enter logic to tell which view is
' showing. EnableDisableControls flips control states, so bulk pastes call it in pairs around the
' work.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinProgressBar
Imports Infragistics.Win
Imports Infragistics
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid.ExcelExport

Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every branch exits once it has acted, so one key press runs at most one of the Enter, copy,
    ''' paste, undo, F2 or find paths. Any exception resets the paste state in the catch block.
    ''' </summary>
    Private Sub grdData_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdData.KeyDown
        Try

            ' Every later branch reads ActiveCell, so nothing runs without one.
            If grdData.ActiveCell Is Nothing Then Exit Sub
            If e.KeyCode = Keys.Enter Then
                ' Entry 0 of cmbenter moves Enter to the next row. Entry 1 moves it to the next
                ' cell.
                If Me.cmbenter.SelectedIndex = 0 Then
                    Dim lastrow As Integer
                    ' The caption names the view a click would switch to. "Show all" means only
                    ' modified rows are visible, and "Show modified" means all rows are.
                    If Me.btnModifed.Text = "Show all" Then

                        ' With an active row index of -1 there is no row position to compare
                        ' against, so the grid just moves below the cell.
                        If Me.grdData.ActiveRow.Index = -1 Then
                            grdData.PerformAction(UltraGridAction.BelowCell)
                            Exit Sub
                        End If
                        ' Finds the index of the last row that is not hidden. If every row is
                        ' hidden, lastrow stays 0.
                        Dim rowrn As UltraGridRow
                        For Each rowrn In grdData.Rows
                            If rowrn.Hidden = True Then Continue For
                            lastrow = rowrn.Index
                        Next
                        ' On the last visible row, NextRow has nowhere to go, so BelowCell is used
                        ' and the key press is suppressed. For example, with visible rows 2, 5 and
                        ' 9 and the active row at 9, Enter runs BelowCell.
                        If lastrow = grdData.ActiveCell.Row.Index Then
                            grdData.PerformAction(UltraGridAction.BelowCell)
                            e.SuppressKeyPress = True
                            Exit Sub
                        Else
                            grdData.PerformAction(UltraGridAction.NextRow)
                            Exit Sub
                        End If

                    ElseIf btnModifed.Text = "Show modified" Then

                        If Me.grdData.ActiveRow.Index = -1 Then
                            grdData.PerformAction(UltraGridAction.BelowCell)
                            Exit Sub
                        End If
                        ' In the all-rows view, the last row is the final entry of the filtered-in
                        ' rows. An active row with that index gets BelowCell instead of NextRow.
                        If grdData.ActiveCell.Row.Index = grdData.Rows.GetFilteredInNonGroupByRows()(grdData.Rows.FilteredInNonGroupByRowCount - 1).Index Then
                            grdData.PerformAction(UltraGridAction.BelowCell)
                            e.SuppressKeyPress = True
                            Exit Sub
                        Else
                            grdData.PerformAction(UltraGridAction.NextRow)
                            Exit Sub

                        End If

                    End If
                ElseIf Me.cmbenter.SelectedIndex = 1 Then
                    ' Entry 1 moves Enter across the row to the next cell.
                    grdData.PerformAction(UltraGridAction.NextCell)
                    Exit Sub
                End If
            End If
            ' Ctrl+C copies only a single value into PasteVlaue. It doesn't use the clipboard, and
            ' the Ctrl+V branch below reads the stored value back.
            If e.Control And e.KeyCode = Keys.C And grdData.ActiveCell Is Nothing = False Then
                ' A null cell is never copied, so PasteVlaue keeps whatever was copied before.
                If IsDBNull(grdData.ActiveCell.Value) = True Then
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
                If grdData.ActiveCell.IsInEditMode Then
                    MsgBox("Cell is in edit mode. Cannot copy", MsgBoxStyle.Exclamation, objAP.pAPP_CompanyName)
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
                ''Userdefined cell properties will be skipped in copy/paste
                ColName = Trim(grdData.ActiveCell.Column.ToString)
                ' The column caption is translated to its category name when one exists, because
                ' the rule hashtables are keyed by category name.
                If hshCategName.ContainsKey(ColName) Then ColName = Trim(hshCategName.Item(ColName))

                ' Blocks the copy for a text-typed, non-editable column holding DateTime data, and
                ' for any column flagged duplicate-checked, unique or locked. A DBNull lock entry
                ' counts as 0 (unlocked).
                If (hshDtype.Item(ColName).ToString.ToUpper = "TEXT" And grdData.ActiveCell.Column.DataType.ToString = "System.DateTime" And hshEditable.Item(ColName) = "N") Or (hshDup.Item(ColName).ToString.ToUpper = "Y") Or (hshUniq.Item(ColName).ToString.ToUpper = "Y") Or (If(IsDBNull(hshLock.Item(ColName)) = True, 0, hshLock.Item(ColName)) = 1) Then
                    e.SuppressKeyPress = True
                    Exit Sub
                End If


                If grdData.ActiveCell.Column.CellActivation = Activation.Disabled Then Exit Sub
                ' Remembers the source column. Ctrl+V later pastes only while the active cell is
                ' in this same column.
                lastcolindx = grdData.ActiveCell.Column.Index
                ' Dropdown and DateTime columns keep the underlying value, so the list key or date
                ' survives. Other columns store the displayed text.
                If grdData.ActiveCell.Column.Style = ColumnStyle.DropDownList Then
                    PasteVlaue = grdData.ActiveCell.Value
                ElseIf grdData.ActiveCell.Column.DataType.Name = "DateTime" Then
                    PasteVlaue = grdData.ActiveCell.Value
                Else
                    PasteVlaue = grdData.ActiveCell.Text
                End If
            End If

            ' A paste needs the active column to match the column of the last copy. For example,
            ' after copying from column 4, Ctrl+V in column 6 does nothing.
            If e.Control And e.KeyCode = Keys.V And grdData.ActiveCell Is Nothing = False And lastcolindx = grdData.ActiveCell.Column.Index Then
                ColName = grdData.ActiveCell.Column.ToString
                If hshCategName.ContainsKey(Trim(grdData.ActiveCell.Column.ToString)) Then
                    ColName = hshCategName.Item(Trim(grdData.ActiveCell.Column.ToString))
                End If

                If hshDtype.Item(ColName).ToString.ToUpper = "TEXT" And grdData.ActiveCell.Column.DataType.ToString = "System.DateTime" And hshEditable.Item(ColName) = "N" Then Exit Sub
                ' A paste goes ahead only when the column's duplicate flag is exactly "N" and it
                ' is not locked, so any other duplicate flag blocks it.
                If (hshDup.Item(Trim(ColName)) <> "N" Or hshLock.Item(Trim(ColName)) = 1) Then Exit Sub
                If grdData.ActiveCell.Column.CellActivation = Activation.Disabled Then Exit Sub
                ' Ctrl+Shift+V fills the whole column after a confirmation. A multi-cell selection
                ' fills only the selected cells, and otherwise only the active cell is filled.
                If e.Shift = True Then
                    If Windows.Forms.DialogResult.Yes = MessageBox.Show("Do you wish to paste on entire column? ", "MELLANIA Bulk Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        ' This toggles the controls off, and the matching call after the loop
                        ' toggles them back on. BeginUpdate holds repainting until EndUpdate.
                        EnableDisableControls()
                        grdData.BeginUpdate()
                        IsPasting = True
                        Dim Rowenrr As UltraGridRow()
                        Dim RowI As Integer
                        Dim urow As UltraGridRow
                        Dim CanChangeStatus As Boolean
                        ' Only rows that pass the grid's filters are written, and the loop also
                        ' skips hidden rows, so the modified-only view limits the fill to modified
                        ' rows.
                        Rowenrr = Me.grdData.Rows.GetFilteredInNonGroupByRows

                        For RowI = 0 To Rowenrr.Length - 1
                            urow = Rowenrr(RowI)
                            If urow.Hidden = True Then Continue For
                            ' For the Activity Status column under this prodname, each row's cell
                            ' must pass CanChangeActivityStatus, and rows that fail keep their
                            ' value.
                            If grdData.ActiveCell.Column.Key = "Activity Status" And prodname = "RPOS7" Then
                                CanChangeStatus = CanChangeActivityStatus(grdData.Rows(urow.Index).Cells.Item(ColName))
                                If CanChangeStatus = True Then
                                    If IsNumeric(PasteVlaue) Then
                                        grdData.Rows(urow.Index).Cells.Item(ColName).Value = Val(PasteVlaue)
                                    ElseIf IsDate(PasteVlaue) Then
                                        grdData.Rows(urow.Index).Cells.Item(ColName).Value = PasteVlaue
                                    Else
                                        grdData.Rows(urow.Index).Cells.Item(ColName).Value = PasteVlaue
                                    End If
                                End If
                            ElseIf grdData.ActiveCell.Column.Key = "HSN/SAC Code" Or grdData.ActiveCell.Column.Key = "HSN Code" Then
                                grdData.Rows(urow.Index).Cells.Item(ColName).Value = PasteVlaue
                            ElseIf IsNumeric(PasteVlaue) Then
                                grdData.Rows(urow.Index).Cells.Item(ColName).Value = Val(PasteVlaue)
                            ElseIf IsDate(PasteVlaue) Then
                                grdData.Rows(urow.Index).Cells.Item(ColName).Value = PasteVlaue
                            Else
                                grdData.Rows(urow.Index).Cells.Item(ColName).Value = PasteVlaue
                            End If
                        Next

                        ' UpdateData commits the written cells to the data source before
                        ' repainting resumes.
                        IsPasting = False
                        grdData.UpdateData()
                        grdData.EndUpdate()
                        EnableDisableControls()
                        ' Clears any selection left from the paste, then reactivates and selects
                        ' the active cell so focus returns to where the paste started.
                        grdData.Selected.Cells.Clear()
                        grdData.ActiveCell.Activate()
                        grdData.ActiveCell.Selected = True
                        grdData.Focus()
                        Exit Sub
                    Else
                        grdData.Focus()
                        Exit Sub
                    End If
                ElseIf grdData.Selected.Cells.Count > 1 Then
                    EnableDisableControls()
                    grdData.BeginUpdate()
                    IsPasting = True
                    Dim i As Integer
                    For i = 0 To grdData.Selected.Cells.Count - 1
                        ' The Activity Status check looks at the active cell's column, not at each
                        ' selected cell's column.
                        If grdData.ActiveCell.Column.Key = "Activity Status" And prodname = "RPOS7" Then
                            Dim canchangestatusinmultiselect As Boolean
                            canchangestatusinmultiselect = CanChangeActivityStatus(grdData.Selected.Cells(i))
                            If canchangestatusinmultiselect = True Then
                                If IsNumeric(PasteVlaue) Then
                                    grdData.Selected.Cells(i).Value = Val(PasteVlaue)
                                ElseIf IsDate(PasteVlaue) Then
                                    grdData.Selected.Cells(i).Value = PasteVlaue
                                Else
                                    grdData.Selected.Cells(i).Value = PasteVlaue
                                End If
                            End If
                        Else
                            If IsNumeric(PasteVlaue) Then
                                grdData.Selected.Cells(i).Value = Val(PasteVlaue)
                            ElseIf IsDate(PasteVlaue) Then
                                grdData.Selected.Cells(i).Value = PasteVlaue
                            Else
                                grdData.Selected.Cells(i).Value = PasteVlaue
                            End If
                        End If

                    Next
                    IsPasting = False
                    grdData.UpdateData()
                    grdData.EndUpdate()
                    EnableDisableControls()
                    grdData.Selected.Cells.Clear()
                    grdData.ActiveCell.Activate()
                    grdData.ActiveCell.Selected = True
                    grdData.Focus()
                    Exit Sub
                Else
                    ' Single-cell paste: the same conversion rules as the column fill, applied to
                    ' the active cell only, with no control toggling.
                    IsPasting = True
                    If grdData.ActiveCell.Column.Key = "Activity Status" And prodname = "RPOS7" Then

                        If CanChangeActivityStatus(grdData.ActiveCell) = True Then
                            If IsNumeric(PasteVlaue) Then
                                grdData.ActiveCell.Value = Val(PasteVlaue)
                            ElseIf IsDate(PasteVlaue) Then
                                grdData.ActiveCell.Value = PasteVlaue
                            Else
                                grdData.ActiveCell.Value = PasteVlaue
                            End If
                        End If
                    ElseIf grdData.ActiveCell.Column.Key = "HSN/SAC Code" Or grdData.ActiveCell.Column.Key = "HSN Code" Then
                        grdData.ActiveCell.Value = PasteVlaue
                    ElseIf IsNumeric(PasteVlaue) Then
                        grdData.ActiveCell.Value = Val(PasteVlaue)
                    ElseIf IsDate(PasteVlaue) Then
                        grdData.ActiveCell.Value = PasteVlaue
                    Else
                        grdData.ActiveCell.Value = PasteVlaue
                    End If
                End If
                IsPasting = False
                grdData.UpdateData()
                Exit Sub
            End If

            ' And binds tighter than Or, so this branch runs on Ctrl+Z in any state, or on Delete
            ' when the cell is not being edited.
            If e.Control And e.KeyCode = Keys.Z Or e.KeyCode = Keys.Delete And grdData.ActiveCell.IsInEditMode = False Then

                ' Only cells drawn with a blue foreground are restored. The value comes from
                ' dtdup, in the row whose primary-key column PrmKey matches this grid row.
                If grdData.ActiveCell.IsInEditMode = False And grdData.ActiveCell.Appearance.ForeColor = Color.Blue Then
                    VwDtl = dtdup.DefaultView
                    ' Builds a filter such as "ItemId =42" from the key column name and the row's
                    ' key value. The value is placed unquoted.
                    VwDtl.RowFilter = "" & Trim(grdData.ActiveCell.Row.Cells(PrmKey).Column.ToString) & " =" & grdData.ActiveCell.Row.Cells(PrmKey).Value & ""

                    ' When a matching row exists, the first one supplies the value for the column
                    ' of the same name. Otherwise the cell is left as is.
                    If VwDtl.Count > 0 Then
                        grdData.ActiveCell.Value = VwDtl(0).Item(Trim(grdData.ActiveCell.Column.ToString))
                        grdData.UpdateData()
                    End If
                    Exit Sub
                End If
            ElseIf e.KeyCode = Keys.F2 Then
                ''User defined Command Keys
                ColName = grdData.ActiveCell.Column.ToString
                ' F2 on a column marked non-editable is swallowed.
                If hshEditable.ContainsKey(Trim(grdData.ActiveCell.Column.ToString)) Then
                    If hshEditable.Item(Trim(grdData.ActiveCell.Column.ToString)) = "N" Then
                        e.SuppressKeyPress = True
                        Exit Sub
                    End If
                End If
                If hshCategName.ContainsKey(Trim(grdData.ActiveCell.Column.ToString)) Then
                    ColName = hshCategName.Item(Trim(grdData.ActiveCell.Column.ToString))
                End If
                ' Text display columns that are editable enter edit mode with the caret placed
                ' after the last character instead of the text being selected.
                If hshDistype.Item(Trim(ColName)).ToString.ToUpper = "TEXT" And hshEditable.Item(Trim(ColName)).ToString.ToUpper = "Y" Then
                    grdData.PerformAction(UltraGridAction.EnterEditMode)
                    If grdData.ActiveCell.IsInEditMode = True Then
                        grdData.ActiveCell.SelStart = grdData.ActiveCell.Text.Length
                    End If
                Else
                    grdData.PerformAction(UltraGridAction.EnterEditMode)
                End If
                ' Marks the key handled so the grid's own F2 handling doesn't also run.
                e.Handled = True
                Exit Sub
            ElseIf e.Control And e.KeyCode = Keys.F Then
                ' Ctrl+F builds a small modal window each time, with one text box that
                ' autocompletes column names.
                ModWndw = New System.Windows.Forms.Form
                ModWndw.StartPosition = FormStartPosition.CenterScreen
                ModWndw.ControlBox = False
                ModWndw.Size = New System.Drawing.Size(300, 50)
                ModWndw.Text = "Find Data Field"
                Dim txtsrch As New TextBox
                txtsrch.Size = New System.Drawing.Size(300, 50)
                txtsrch.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                txtsrch.AutoCompleteSource = AutoCompleteSource.CustomSource
                Dim cll As UltraGridCell
                ' Column names come from the first row's cells, skipping any containing
                ' "[hidden]". A grid with no rows makes Rows(0) throw, and the catch block reports
                ' it.
                For Each cll In Me.grdData.Rows(0).Cells
                    If cll.Column.ToString.Contains("[hidden]") Then Continue For
                    txtsrch.AutoCompleteCustomSource.Add(cll.Column.ToString)
                Next
                ModWndw.Controls.Add(txtsrch)
                ' modwnd_keydown sets Col2Focus and closes the window. ControlBox is off, so Enter
                ' and Escape are the keyboard ways out.
                AddHandler txtsrch.KeyDown, AddressOf modwnd_keydown
                ModWndw.ShowDialog()
                ModWndw.Dispose()
                ' An empty Col2Focus, left by Escape, means no jump. A name that doesn't match an
                ' existing cell is ignored.
                If Col2Focus <> "" Then
                    Dim rowindex As Integer
                    ' If the active row's index is -1, the field is looked for in the first row.
                    rowindex = IIf(Me.grdData.ActiveCell.Row.Index = -1, 0, Me.grdData.ActiveCell.Row.Index)
                    If Me.grdData.Rows(rowindex).Cells.Exists(Col2Focus) Then
                        Me.grdData.ActiveCell = Me.grdData.Rows(rowindex).Cells.Item(Col2Focus)
                        Me.grdData.ActiveColScrollRegion.ScrollColIntoView(Me.grdData.ActiveCell.Column)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Undoes what an interrupted paste left behind: clears IsPasting and re-enables the
            ' controls if the paste had toggled them off.
            IsPasting = False
            If btnUpdate.Enabled = False Then EnableDisableControls()
            ' Ends a pending BeginUpdate so the grid doesn't stay frozen after an error.
            If grdData.IsUpdating = True Then grdData.EndUpdate()
            If ProgBar.Visible = False Then ProgBar.Visible = True
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "grdData_keyDown", False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Gives focus to the control keyed "txtrep" on ModWndw, so ModWndw must hold such a control
    ''' when this runs.
    ''' </summary>
    Public Sub modwndw_load(ByVal sender As Object, ByVal e As System.EventArgs)
        ModWndw.Controls("txtrep").Focus()
    End Sub

    Public Sub modwnd_keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The handler acts only while ModWndw is the find window, identified by its caption.
        If ModWndw.Text = "Find Data Field" Then
            If e.KeyCode = Keys.Enter Then
                Dim txtsrchbx As TextBox
                txtsrchbx = sender
                ' The typed text becomes the column name that grdData_KeyDown jumps to after
                ' ShowDialog returns.
                Col2Focus = txtsrchbx.Text
                ModWndw.Close()

            ElseIf e.KeyCode = Keys.Escape Then
                Col2Focus = ""
                ModWndw.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters typed characters per column and row, then lets typing on a cell that is not being
    ''' edited start editing with that character replacing the cell's text.
    ''' </summary>
    Private Sub grdData_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grdData.KeyPress
        Try
            If grdData.ActiveCell Is Nothing Then Exit Sub

            ''Disable Certain Column cells
            Dim grid As UltraGrid = Nothing
            Dim cell As UltraGridCell = Nothing

            ' cell comes from the sender, which must be the grid. ColName is set here from the
            ' active cell.
            If TypeOf sender Is UltraGrid Then grid = DirectCast(sender, UltraGrid)
            If grid IsNot Nothing Then cell = grid.ActiveCell
            ColName = Trim(grdData.ActiveCell.Column.ToString)

            ' When MStPk is 109, the Name cell of the row whose Code reads as 1 cannot be typed
            ' into.
            If MStPk = 109 Then
                Dim row1 As UltraGridRow
                row1 = cell.Row
                If Convert.ToString(row1.Cells("Code").Value) = 1 Then
                    If grdData.ActiveCell.Column.ToString = "Name" Then
                        e.KeyChar = Nothing
                        e.Handled = True
                        Exit Sub
                    End If
                End If
            End If
            ColName = Trim(grdData.ActiveCell.Column.ToString)
            ' Under this prodname, category columns on rows whose Product Type is "4" reject
            ' typing. This applies only when the grid has a Product Type column and
            ' IsGSTupdateTemplate is False.
            If prodname = "RPOS7" And hshCategName.ContainsKey(ColName) Then
                Dim row As UltraGridRow
                row = cell.Row
                If hshcol.ContainsKey("Product Type") And IsGSTupdateTemplate = False Then
                    If Convert.ToString(row.Cells("Product Type").Value) = "4" Then
                        e.KeyChar = Nothing
                        e.Handled = True
                        Exit Sub
                    End If
                End If
            End If
            ' For columns listed in hshdontallowsplchar, a character whose code is a member of
            ' splchars is dropped.
            If hshdontallowsplchar.ContainsKey(ColName) Then
                ' The character's numeric code is checked against the values defined in splchars.
                ' A dropped character becomes Chr(0), which Char.IsControl treats as a control
                ' character, so the edit-mode block below is skipped too.
                If System.Enum.IsDefined(GetType(splchars), Convert.ToInt32(e.KeyChar)) Then
                    e.KeyChar = Nothing
                End If
            End If

            ' Only a printable key on a cell that is not being edited but can be edited starts
            ' edit mode here. Control keys such as Backspace and Tab pass through unchanged.
            If (cell IsNot Nothing) AndAlso (cell.IsInEditMode = False) AndAlso (cell.CanEnterEditMode = True) AndAlso (Char.IsControl(e.KeyChar) = False) Then
                grid.PerformAction(UltraGridAction.EnterEditMode)
                ' Continues only when entering edit mode actually succeeded on the same cell.
                If grid.ActiveCell Is cell AndAlso cell.IsInEditMode Then
                    Dim editor As EmbeddableEditorBase = grdData.ActiveCell.EditorResolved
                    If editor.SupportsSelectableText Then
                        editor.SelectionStart = 0
                        editor.SelectionLength = editor.TextLength

                        If TypeOf editor Is EditorWithMask Then
                            ' MM editor handles the input - so prevent the original character being input
                            editor.SelectedText = String.Empty
                        Else
                            ' Not an MM editor - so update {selStart, selLength} and ensure the grid
                            ' does not process this keypress further
                            editor.SelectedText = New String(e.KeyChar, 1)
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "grdData_KeyPress", False, "")
        End Try

    End Sub

    ''' <summary>
    ''' The caption tells which view a click switches to, and the rows' back color decides
    ''' visibility. Rows painted LavenderBlush are treated as modified and are never hidden.
    ''' </summary>
    Private Sub btnModifed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModifed.Click
        Try
            ' Hides every row not painted LavenderBlush. With no rows, neither the caption nor any
            ' row changes.
            If btnModifed.Text = "Show modified" Then
                If grdData.Rows.Count > 0 Then
                    btnModifed.Text = "Show all"
                    Dim rowenrr As RowEnumerator
                    rowenrr = Me.grdData.Rows.GetEnumerator
                    While rowenrr.MoveNext
                        If rowenrr.Current.Appearance.BackColor = Color.LavenderBlush Then
                            Continue While
                        Else
                            rowenrr.Current.Hidden = True
                        End If
                    End While
                End If
            Else
                ' Unhides the rows hidden earlier. LavenderBlush rows are skipped because they
                ' were never hidden.
                btnModifed.Text = "Show modified"
                If Me.grdData.Rows.Count > 0 Then
                    btnModifed.Text = "Show modified"
                    Dim rowenrr As RowEnumerator
                    rowenrr = Me.grdData.Rows.GetEnumerator
                    While rowenrr.MoveNext
                        If rowenrr.Current.Appearance.BackColor = Color.LavenderBlush Then
                            Continue While
                        Else
                            rowenrr.Current.Hidden = False
                        End If
                    End While

                End If
            End If
            grdData.Focus()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            grdData.Focus()
            WriteErrorLog(ex.Message, True, "frmUpdate", "btnModified_Click", False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Each control's Enabled state is inverted rather than set, so calls must come in pairs: the
    ''' first disables everything for a bulk paste and the second restores it. An unpaired call
    ''' leaves the form in the opposite state.
    ''' </summary>
    Public Sub EnableDisableControls()
        Me.grdData.Enabled = Not Me.grdData.Enabled
        Me.btnUpdate.Enabled = Not Me.btnUpdate.Enabled
        Me.btnClear.Enabled = Not Me.btnClear.Enabled
        Me.btnModifed.Enabled = Not Me.btnModifed.Enabled
        Me.btnexit.Enabled = Not Me.btnexit.Enabled
        Me.cmbenter.Enabled = Not Me.cmbenter.Enabled
    End Sub

End Class
