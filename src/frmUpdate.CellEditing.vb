' Handles cell editing in the bulk-update grid: it checks each edit before it commits, highlights
' cells whose values differ from a snapshot, and guards the refresh and exit buttons. Per-column
' hashtables such as hshDtype, hshalwNul, hshDup and hshCategName drive the checks and the
' formatting. RefreshData empties those tables through Clear, calls QueryBuilder, loads dtDtl, and
' keeps dtdup as a copy. AfterCellUpdate compares each edit against dtdup and tints the row
' LavenderBlush when they differ. The exit button counts those tinted rows to warn about pending
' changes.
Imports Infragistics.Win.UltraWinGrid
Imports System.Text.RegularExpressions

Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns a cell value into SQL literal text according to the column's entry in hshDtype, so col
    ''' is expected to have one. For example, Text "O'Neil" becomes 'O''Neil', an empty Int becomes
    ''' 0, and a Date becomes '2020-01-31' style text.
    ''' </summary>
    Function FormatQryValue(ByVal col As String, ByVal Val As Object) As String

        Dim strDtype As String = hshDtype(col).ToString().ToUpper

        If strDtype = "Int".ToUpper Then
            ' An empty Int is sent as 0 so the literal is never blank. Money does the same below.
            If Val.ToString = "" Then Val = 0
            Return Val

        ElseIf strDtype = "Text".ToUpper Then
            Return "'" & Val.ToString.Replace("'", "''") & "'"

        ElseIf strDtype = "Time".ToUpper Then
            ' Time values are returned unquoted and unchanged.
            Return Val

        ElseIf strDtype = "Money".ToUpper Then
            If Val.ToString = "" Then Val = 0
            Return Val

        ElseIf strDtype = "Date".ToUpper Then
            ' Year first, so the literal reads the same whatever the machine's regional settings.
            Return "'" & Format(CDate(Val), "yyyy-MM-dd") & "'"
        Else
            ' Types not listed above are quoted only when not numeric: "12.5" stays 12.5, while
            ' "abc" becomes 'abc'.
            If IsNumeric(Val) Then
                Return Val
            Else
                Return "'" & Val.ToString.Replace("'", "''") & "'"
            End If
        End If
    End Function

    ''' <summary>
    ''' Marks a cell as changed when its value differs from the same column of the dtdup row that
    ''' has the same PrmKey value. A changed cell is shown in bold blue, its row is tinted, and the
    ''' change is pushed to the data source unless a paste is in progress.
    ''' </summary>
    Private Sub grdData_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles grdData.AfterCellUpdate
        Try
            Dim str, dtstr As String
            str = ""
            dtstr = ""
            If e.Cell.Row.Index <> -1 Then


                ' A DBNull cell compares as empty text, except in Text columns that allow nulls,
                ' where the column's hshDefName entry is compared instead.
                If IsDBNull(e.Cell.Value) Then
                    If hshDistype(e.Cell.Column.ToString) = "Text" And hshalwNul(e.Cell.Column.ToString) = "Y" Then
                        str = hshDefName(e.Cell.Column.ToString)
                    End If
                ElseIf IsNumeric(e.Cell.Value) Then

                    ' Both sides end up as String, so the comparison at the If below is a text
                    ' comparison.
                    str = If(IsDBNull(e.Cell.Value), 0, e.Cell.Value)
                Else
                    str = If(IsDBNull(e.Cell.Value), "", e.Cell.Value)
                End If
                dtstr = ""
                ' Rows.Find needs dtdup to carry a primary key, and DataTable.Copy keeps dtDtl's.
                ' A key missing from the snapshot gives Nothing, and indexing it throws into the
                ' Catch.
                If Not IsDBNull(dtdup.Rows.Find((e.Cell.Row.Cells(PrmKey).Value))(e.Cell.Column.ToString)) Then
                    dtstr = dtdup.Rows.Find((e.Cell.Row.Cells(PrmKey).Value))(e.Cell.Column.ToString)
                End If
                If dtstr <> str And e.Cell.Row.Index <> -1 Then
                    e.Cell.Appearance.ForeColor = Color.Blue
                    e.Cell.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    e.Cell.Row.Appearance.BackColor = Color.LavenderBlush
                    ' During a paste, UpdateData is not run for each cell.
                    If IsPasting = False Then
                        grdData.UpdateData()
                    End If
                Else
                    e.Cell.Appearance.ForeColor = Color.Black
                    e.Cell.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
                    e.Cell.Row.Appearance.BackColor = Color.White
                    ' The row keeps its tint while any other cell in it is still blue, so
                    ' reverting one cell does not hide other pending changes.
                    Dim bcell As UltraGridCell
                    For Each bcell In e.Cell.Row.Cells
                        If bcell.Appearance.ForeColor = Color.Blue Then
                            e.Cell.Row.Appearance.BackColor = Color.LavenderBlush
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "After cell update", False, "")

        End Try
    End Sub

    ''' <summary>
    ''' Cancels the dropdown for RPOS7 category columns when the row's Product Type is "4". For
    ''' master 109, it also cancels it on the Status column of the row whose Code is 1.
    ''' </summary>
    Private Sub grdData_BeforeCellListDropDown(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles grdData.BeforeCellListDropDown
        Try
            If e.Cell.Row.Index = -1 Then Exit Sub
            ' ColName is a form-level field shared with the other handlers. Here it is taken from
            ' ActiveCell rather than e.Cell.
            ColName = Trim(grdData.ActiveCell.Column.ToString)
            If ProdName = "RPOS7" And hshCategName.ContainsKey(ColName) And e.Cell.Row.Index <> -1 Then
                Dim prod_type As String
                Dim selected_row As Infragistics.Win.UltraWinGrid.UltraGridRow
                selected_row = e.Cell.Row
                If hshcol.ContainsKey("Product Type") And IsGSTupdateTemplate = False Then
                    prod_type = selected_row.Cells("Product Type").Value
                    If prod_type = "4" Then e.Cancel = True
                End If
            End If
            If MStPk = 109 Then
                Dim selected_status_row As Infragistics.Win.UltraWinGrid.UltraGridRow
                selected_status_row = e.Cell.Row
                If (Convert.ToString(selected_status_row.Cells("Code").Value) = 1) Then
                    If (grdData.ActiveCell.Column.ToString = "Status") Then
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "Before Cell list dropdown", False, "")

        End Try
    End Sub

    ''' <summary>
    ''' Runs the edit checks in order: duplicates, blanks, mobile and e-mail for master 109, Product
    ''' Type "4", then activity status. The first failure cancels the edit and exits.
    ''' </summary>
    Private Sub grdData_BeforeCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.BeforeCellUpdateEventArgs) Handles grdData.BeforeCellUpdate
        Try
            ColName = Trim(grdData.ActiveCell.Column.ToString)
            ' While pasting, only category columns are checked, and every other column passes
            ' unchecked.
            If ((IsPasting = True And hshCategName.ContainsKey(ColName) = False) Or e.Cell.Row.Index = -1) Then Exit Sub
            Dim strval As String, suppval As String
            strval = If(IsDBNull(e.Cell.OriginalValue), "", e.Cell.OriginalValue)
            suppval = If(IsDBNull(e.NewValue), "", e.NewValue)
            ' Quotes, pipes and double quotes are stripped only from this local copy used by the
            ' checks. e.NewValue itself is left as it was.
            If (suppval <> "" And Not IsNumeric(suppval)) Then
                suppval = suppval.Replace("'", "")
                suppval = suppval.Replace("|", "")
                suppval = suppval.Replace("""", "")
            End If
            ' The duplicate test ignores case and surrounding spaces and skips blank cells: "ABC "
            ' in another row matches "abc" here.
            If hshDup(ColName) = "Y" AndAlso strval <> suppval Then
                Dim gd As UltraGridRow
                For Each gd In grdData.Rows
                    If Not e.Cell.Row.Index = gd.Index And Not Trim(gd.Cells(ColName).Text) = "" And Trim(gd.Cells(ColName).Text.ToUpper) = Trim(e.Cell.Text.ToUpper) Then
                        MsgBox("Duplicate values not allowed")
                        e.Cancel = True
                        Exit Sub
                    End If
                Next
            End If
            ' Columns flagged "N" in hshalwNul reject a value that is blank after trimming.
            If hshalwNul(ColName) = "N" AndAlso Trim(suppval) = "" Then
                MsgBox("Empty values not allowed")
                e.Cancel = True
                Exit Sub
            End If
            ' The mobile check reads the row cell's Text rather than e.NewValue.
            If MStPk = "109" Then
                Dim phone_row As UltraGridRow
                phone_row = e.Cell.Row
                If ColName = "Mobile" Then
                    'Validate mobile number
                    If IsValidMobileNumber(Trim(phone_row.Cells(ColName).Text)) = False Then

                        MsgBox("Not a valid mobile number", MsgBoxStyle.Information)
                        e.Cancel = True
                        Exit Sub

                    End If
                End If
            End If
            If MStPk = "109" Then
                Dim phone_row As UltraGridRow
                phone_row = e.Cell.Row
                If ColName = "E-mail" Then
                    If IsValidEmail((phone_row.Cells(ColName).Text)) = False Then
                        MsgBox("not a valid email Id", MsgBoxStyle.Information)
                        e.Cancel = True
                        Exit Sub
                    End If

                End If
            End If
            ' Applies the same Product Type "4" rule as BeforeCellListDropDown, so category cells
            ' in those rows cannot be changed by typing or pasting.
            If ProdName = "RPOS7" And hshCategName.ContainsKey(ColName) Then
                Dim selected_row As Infragistics.Win.UltraWinGrid.UltraGridRow
                selected_row = e.Cell.Row
                If hshcol.ContainsKey("Product Type") And IsGSTupdateTemplate = False Then
                    If selected_row.Cells("Product Type").Value = "4" Then e.Cancel = True : Exit Sub
                End If
            End If
            ' When the status change is refused, the edit is also undone if the cell is still in
            ' edit mode, so the rejected text does not stay on screen.
            If ProdName = "RPOS7" And e.Cell.Row.Index <> -1 Then
                If (CanChangeActivityStatus(e.Cell) = False) Then
                    e.Cancel = True
                    If e.Cell.IsInEditMode Then
                        grdData.PerformAction(UltraGridAction.UndoCell)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "Before cell update", False, "")

        End Try
    End Sub

    Function IsValidEmail(ByVal strIn As String) As Boolean
        Return Regex.IsMatch(strIn,
                   "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,}|[0-9]{1,3})(\]?)$")
    End Function

    ''' <summary>
    ''' Asks before reloading. The warning is stronger when dtDtl holds pending changes, and
    ''' EnableDisableControls runs both before the prompt and in Finally.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Try

            EnableDisableControls()
            'Refreshing the grid will make the changes missed by the user so we are asking for refresh
            Dim msg As String
            ' GetChanges returns Nothing when no row has been added, modified or deleted.
            If dtDtl.GetChanges() Is Nothing Then
                msg = "Do wish to refresh ?                "
            Else
                msg = "Your changes will be ignored! wish to continue refreshing ?"
            End If

            If DialogResult.Yes <> MessageBox.Show(msg, "MELLANIA Bulk Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then Exit Sub
            RefreshData()
            ' RefreshData already calls loadlayoutui when data loads, so on that path the layout
            ' is applied twice.
            loadlayoutui()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
        Finally
            EnableDisableControls()
            grdData.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads from scratch. The grid is detached before Clear sets dtDtl to Nothing, and the query
    ''' runs only when MStPk is positive and SelQry is not empty.
    ''' </summary>
    Public Sub RefreshData()
        Try
            btnModifed.Text = "Show modified"
            grdData.DataSource = Nothing
            Clear()
            QueryBuilder()

            If MStPk > 0 And SelQry <> "" Then
                dtDtl = Con.GetDataTable(SelQry, TransactionObj)
                ' dtdup is taken right after loading and before any edit, because AfterCellUpdate
                ' uses it as the baseline for highlighting.
                dtdup = dtDtl.Copy
                LoadData()
                loadlayoutui()
                grdData.Focus()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "RefreshData", False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Empties every per-column lookup table and drops dtDtl. dtdup is left as it is.
    ''' </summary>
    Sub Clear()
        hshAttribPk.Clear()
        hshgetattpk.Clear()
        hshcol.Clear()
        hshUniq.Clear()
        hshDistype.Clear()
        hshDtype.Clear()
        hshDecpattern.Clear()
        hshlen.Clear()
        hshMax.Clear()
        hshcaps.Clear()
        hshEditable.Clear()
        hshLst.Clear()
        hshSQL.Clear()
        hshDup.Clear()
        hshLock.Clear()
        hshLookup.Clear()
        hshListID.Clear()
        hshListName.Clear()
        hshDefID.Clear()
        hshDefName.Clear()
        hshCategName.Clear()
        hshalwNul.Clear()
        hshCantHide.Clear()
        hshVwQry.Clear()
        hshIsbulkupdate.Clear()
        hshdontallowsplchar.Clear()
        dtDtl = Nothing
    End Sub

    ''' <summary>
    ''' Adds an Enter mapping for each Tab mapping, with the same action, states and modifier keys.
    ''' Calling it twice adds the mappings twice.
    ''' </summary>
    Private Sub MakeEnterActLikeTab(ByVal Grid As UltraGrid)
        Dim gkp, ogkp As GridKeyActionMapping
        For Each ogkp In Grid.KeyActionMappings
            If ogkp.KeyCode = Keys.Tab Then
                gkp = New GridKeyActionMapping(Keys.Enter, ogkp.ActionCode, ogkp.StateDisallowed, ogkp.StateRequired, ogkp.SpecialKeysDisallowed, ogkp.SpecialKeysRequired)
                Grid.KeyActionMappings.Add(gkp)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts rows still tinted LavenderBlush by AfterCellUpdate and adds a warning to the exit
    ''' prompt when there are any.
    ''' </summary>
    Private Sub btnexit_Click(sender As Object, e As EventArgs) Handles btnexit.Click
        Try
            Dim count As Integer = 0
            Dim row As UltraGridRow
            For Each row In grdData.Rows
                If row.Appearance.BackColor = Color.LavenderBlush Then
                    count = count + 1
                End If
            Next

            Dim msg As String
            If (count > 0) Then
                msg = "Your changes are not updated.." & vbNewLine
            Else
                msg = ""
            End If
            ' Answering No returns focus to the grid and keeps the form open.
            If DialogResult.Yes <> MessageBox.Show(msg & "Do you want to exit?", "MELLANIA Bulk Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then grdData.Focus() : Exit Sub
            Close()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
        End Try
    End Sub

    Private Sub grdData_BeforeColumnChooserDisplayed(sender As Object, e As BeforeColumnChooserDisplayedEventArgs) Handles grdData.BeforeColumnChooserDisplayed
        Try
            e.Dialog.ColumnChooserControl.ColumnDisplayOrder = Infragistics.Win.UltraWinGrid.ColumnDisplayOrder.Alphabetical
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
        End Try
    End Sub

    ''' <summary>
    ''' Allows a multi-cell selection only within one column. For cells from columns A, A and B,
    ''' index 0 and index 1 are stored, and index 2 is not found among the stored names, so the
    ''' selection is cancelled. The keys are indexes, so Add never meets a duplicate key.
    ''' </summary>
    Private Sub grdData_BeforeSelectChange(sender As Object, e As BeforeSelectChangeEventArgs) Handles grdData.BeforeSelectChange
        Dim hsh As New Hashtable
        If e.NewSelections.Cells.Count > 1 Then
            Dim i As Integer
            For i = 0 To e.NewSelections.Cells.Count - 1
                If i = 0 Or hsh.ContainsValue(e.NewSelections.Cells(i).Column.ToString) Then
                    hsh.Add(i, e.NewSelections.Cells(i).Column.ToString)
                Else
                    e.Cancel = True
                    Exit For
                End If
            Next
        End If

    End Sub

    Private Sub grdData_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles grdData.DoubleClickCell
        Try
            If e.Cell.Row.Index = -1 Then Exit Sub
            ColName = Trim(e.Cell.Column.ToString)
            ' Category columns are looked up under the name hshCategName maps them to before
            ' hshDistype and hshEditable are read.
            If hshCategName.ContainsKey(ColName) Then ColName = Trim(hshCategName(ColName))
            ' For an editable Text column with exactly one selected cell, the caret is placed
            ' after the existing text. Otherwise the cell just enters edit mode.
            If hshDistype(ColName).ToString.ToUpper = "TEXT" And hshEditable(ColName).ToString.ToUpper = "Y" And grdData.Selected.Cells.Count = 1 Then
                grdData.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
                If grdData.ActiveCell.IsInEditMode = True Then e.Cell.SelStart = e.Cell.Text.Length
            Else
                grdData.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
        End Try
    End Sub

    Private Sub frmUpdate_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            ' Keeps the bottom panel 50 pixels above the form's lower edge and sizes the upper
            ' panel to the space that remains, minus 100.
            UltraPanel2.Top = Me.Height - UltraPanel2.Height - 50
            UltraPanel3.Height = Me.Height - UltraPanel2.Height - 100
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
        End Try
    End Sub

    ''' <summary>
    ''' Only the Activity Status column is examined, and it returns True at once when the grid has
    ''' no Current Stock column. Any exception is logged and gives False, and every other path gives
    ''' True.
    ''' </summary>
    Public Function CanChangeActivityStatus(ByRef GCell As Infragistics.Win.UltraWinGrid.UltraGridCell) As Boolean
        Try
            If (GCell.Column.Key = "Activity Status") Then
                If Not grdData.DisplayLayout.Bands(0).Columns.Exists("Current Stock") Then Return True
                'if column exists current stock then we can do the check
                Dim currentStock As Integer
                Dim currentStatus As String
                ' A DBNull or non-numeric stock value fails the Integer conversion, which lands in
                ' the Catch and makes the function return False.
                currentStock = grdData.Rows(GCell.Row.Index).Cells("Current Stock").Value
                currentStatus = ""
                ' A paste supplies a one-letter code in PasteVlaue, which is mapped to the status
                ' name. A typed edit uses the cell's text.
                If IsPasting = True Then
                    If PasteVlaue = "R" Then
                        currentStatus = "Regular"
                    ElseIf PasteVlaue = "S" Then
                        currentStatus = "Seasonal/Conditional"
                    ElseIf PasteVlaue = "N" Then
                        currentStatus = "Inactive"
                    End If
                Else
                    currentStatus = GCell.Text
                End If

            End If
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "CanChangeActivityStatus", False, "")
            Return False
        End Try
        Return True
    End Function
End Class
