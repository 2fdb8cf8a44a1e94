' Keyboard handling for the matrix grid. KeyDown turns Enter, F2, Delete, Ctrl+C/V/Z, Backspace
' and letter shortcuts into grid actions and cell edits. KeyPress starts editing on a typed
' character, so the first key replaces the cell text. Copy and paste share form state: Ctrl+C
' stores the column index in lastcolindx and the value in PasteVlaue, and Ctrl+V acts only when
' the active cell is in that same column, so a copy must come before a paste. Bulk pastes set
' IsPasting, wrap their writes in BeginUpdate/EndUpdate, and toggle the controls with
' EnableDisableControls before and after; the catch block undoes these steps if a write throws.
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing
Imports Infragistics
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports ColumnStyle = Infragistics.Win.UltraWinGrid.ColumnStyle
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinEditors

Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    Private Sub GrdMatrix_KeyDown(sender As Object, e As KeyEventArgs) Handles GrdMatrix.KeyDown
        Try
            ' Every branch below reads the active cell, so no key is handled without one.
            If GrdMatrix.ActiveCell Is Nothing Then Exit Sub
            If e.KeyCode = Keys.Enter Then
                If GrdMatrix.ActiveRow Is Nothing Then Exit Sub
                ' On the filter row, Enter moves to the next cell instead of to another row, so
                ' the filter text is committed without leaving the row.
                If GrdMatrix.ActiveRow Is GrdMatrix.Rows.FilterRow Then
                    GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                    Exit Sub
                End If
                ' GoBelow chooses how Enter moves: when it is True, Enter goes down a row; when it
                ' is False, ishowall decides between moving rows and tabbing across cells.
                ' Ctrl+Shift+F12 flips GoBelow.
                If GoBelow = False Then
                    If ishowall = True Then
                        If GrdMatrix.ActiveRow.Index = -1 Then
                            GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                            Exit Sub
                        End If
                        Dim lastVisibleIndex As Integer
                        ' Finds the index of the last visible row. It stays 0 when no row is
                        ' visible.
                        For Each r1 As UltraGridRow In GrdMatrix.Rows
                            If r1.Hidden = False Then
                                lastVisibleIndex = r1.Index
                            End If
                        Next
                        ' On the last visible row, Enter tabs to the next cell and suppresses the
                        ' key press; otherwise it moves down a row. For example, with rows 0 to 4
                        ' and row 4 hidden, lastVisibleIndex is 3, so Enter on row 3 tabs and
                        ' Enter on row 2 moves to row 3.
                        If lastVisibleIndex = GrdMatrix.ActiveCell.Row.Index Then
                            GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                            e.SuppressKeyPress = True
                            Exit Sub
                        End If
                        GrdMatrix.PerformAction(UltraGridAction.NextRow)
                    Else
                        If GrdMatrix.ActiveRow.Index = -1 Then
                            GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                            Exit Sub
                        End If
                        ' Here the last row is the last filtered-in non-group-by row, so rows
                        ' hidden by the filter are skipped. In this branch Enter tabs across cells
                        ' in both cases, and only the last row also suppresses the key press.
                        If GrdMatrix.ActiveCell.Row.Index = GrdMatrix.Rows.GetFilteredInNonGroupByRows(GrdMatrix.Rows.FilteredInNonGroupByRowCount - 1).Index Then
                            GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                            e.SuppressKeyPress = True
                            Exit Sub
                        End If
                        GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                    End If

                Else
                    ' When GoBelow is True, Enter moves down rows, but on the last filtered-in row
                    ' it tabs to the next cell instead.
                    If GrdMatrix.ActiveCell.Row.Index = GrdMatrix.Rows.GetFilteredInNonGroupByRows(GrdMatrix.Rows.FilteredInNonGroupByRowCount - 1).Index Then
                        GrdMatrix.PerformAction(UltraGridAction.NextCellByTab)
                        e.SuppressKeyPress = True
                        Exit Sub
                    End If
                    GrdMatrix.PerformAction(UltraGridAction.NextRow)
                End If
            ElseIf e.KeyCode = Keys.F2 And mode <> "view" Then
                If GrdMatrix.ActiveCell Is Nothing Then Exit Sub
                GrdMatrix.PerformAction(UltraGridAction.EnterEditMode)
                If GrdMatrix.ActiveCell.IsInEditMode = True Then
                    GrdMatrix.ActiveCell.SelStart = GrdMatrix.ActiveCell.Text.Length
                End If
                e.Handled = True
            ElseIf e.KeyCode = Keys.Delete Then
                ' Delete does nothing in view mode or on the filter row, and nothing while the
                ' cell is being edited, so ordinary text deletion still works.
                If mode = "view" Then Exit Sub
                If GrdMatrix.ActiveRow Is GrdMatrix.Rows.FilterRow Then Exit Sub
                If Not GrdMatrix.ActiveCell Is Nothing Then
                    If GrdMatrix.ActiveCell.IsInEditMode = True Then Exit Sub
                    ' A row cannot be cleared or deleted when its item has mih_applies_online = 1
                    ' in med_item_hdr. The item code comes from the row's "code" cell through Val,
                    ' so text that is not a number looks up code 0.
                    If Con.GetValueFromTbl("Select  isnull(mih_applies_online,0) as applies from med_item_hdr with (nolock) where mih_item_code=" & Val(Convert.ToString(GrdMatrix.ActiveCell.Row.Cells("code").Value)), True, Nothing, 30) = 1 Then Exit Sub
                    ' On a filled "disc type" cell, Delete clears the type and resets Disc Value
                    ' to 0 without asking. On any other cell it confirms first, then sets the
                    ' row's Isdeleted flag to 1 and hides the row, so the row stays in the grid's
                    ' data.
                    If GrdMatrix.ActiveCell.Column.ToString.ToLower = "disc type" And Not GrdMatrix.ActiveCell.Text = "" Then
                        GrdMatrix.ActiveCell.SetValue("", False)
                        GrdMatrix.ActiveCell.Row.Cells("Disc Value").SetValue(0, False)
                    ElseIf GrdMatrix.ActiveCell.IsInEditMode = False Then
                        If DialogResult.Yes <> MessageBox.Show("Do you wish to delete this combination ?", "Matrix Extension", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                            Exit Sub
                        End If
                        GrdMatrix.ActiveCell.Row.Cells("Isdeleted").Value = 1
                        GrdMatrix.ActiveCell.Row.Hidden = True
                    End If
                    ' Afterwards the first row becomes active. Focus moves to GrdHead only when
                    ' the grid has no rows, and hidden rows still count in Rows.Count.
                    If GrdMatrix.Rows.Count > 0 Then
                        GrdMatrix.PerformAction(UltraGridAction.FirstRowInGrid)
                    Else
                        GrdHead.Focus()
                    End If
                End If
            ElseIf e.Control And e.KeyCode = Keys.C And Not GrdMatrix.ActiveCell Is Nothing Then
                ' A null cell copies nothing, and the earlier PasteVlaue and lastcolindx stay as
                ' they were.
                If IsDBNull(GrdMatrix.ActiveCell.Value) Then
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
                colname = Trim(GrdMatrix.ActiveCell.Column.ToString)
                ' Only column indexes 2 to 13, plus 18, can be copied. For example, index 14 is
                ' refused because it is above 13 and is not 18.
                If (GrdMatrix.ActiveCell.Column.Index < 2 Or GrdMatrix.ActiveCell.Column.Index > 13) And GrdMatrix.ActiveCell.Column.Index <> 18 Then
                    e.SuppressKeyPress = True
                    Exit Sub
                End If

                ' Dropdown and date columns keep the cell's Value, so the underlying value is
                ' pasted. Other columns keep the displayed Text.
                lastcolindx = GrdMatrix.ActiveCell.Column.Index
                If GrdMatrix.ActiveCell.Column.Style = ColumnStyle.DropDownValidate Then
                    PasteVlaue = GrdMatrix.ActiveCell.Value
                ElseIf GrdMatrix.ActiveCell.Column.DataType.Name = "DateTime" Then
                    PasteVlaue = GrdMatrix.ActiveCell.Value
                Else
                    PasteVlaue = GrdMatrix.ActiveCell.Text
                End If
            ElseIf e.Control And e.KeyCode = Keys.V And Not GrdMatrix.ActiveCell Is Nothing And lastcolindx = GrdMatrix.ActiveCell.Column.Index Then
                ' colname is taken from the target cell. The paste is allowed only when that
                ' cell's column index equals lastcolindx from the last copy.
                colname = GrdMatrix.ActiveCell.Column.ToString

                If (GrdMatrix.ActiveCell.Column.Index < 2 Or GrdMatrix.ActiveCell.Column.Index > 13) And GrdMatrix.ActiveCell.Column.Index <> 18 Then
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
                ' Ctrl+Shift+V asks for confirmation, then writes the value into every visible
                ' filtered-in row of the column and sets Edited = 1 on each of those rows.
                If e.Shift Then
                    If DialogResult.Yes <> MessageBox.Show("Do you wish to paste on entire column? ", "MELLANIA Bulk Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        GrdMatrix.Focus()
                        Exit Sub
                    End If
                    EnableDisableControls()
                    GrdMatrix.BeginUpdate()
                    IsPasting = True
                    ' Each row is written through GrdMatrix.Rows(r.Index), which looks it up in
                    ' the top-level rows collection by index.
                    For Each r As UltraGridRow In GrdMatrix.Rows.GetFilteredInNonGroupByRows()
                        If r.Hidden = False Then
                            ' Numeric text is stored through Val, so "12.50" becomes 12.5. Dates
                            ' and all other values are assigned exactly as copied.
                            If IsNumeric(PasteVlaue) Then
                                GrdMatrix.Rows(r.Index).Cells(colname).Value = Val(PasteVlaue)
                            ElseIf IsDate(PasteVlaue) Then
                                GrdMatrix.Rows(r.Index).Cells(colname).Value = PasteVlaue
                            Else
                                GrdMatrix.Rows(r.Index).Cells(colname).Value = PasteVlaue
                            End If
                            GrdMatrix.Rows(r.Index).Cells("Edited").SetValue(1, False)
                        End If
                    Next
                    ' IsPasting is cleared before UpdateData commits the changes. EndUpdate
                    ' resumes painting, and the second EnableDisableControls call toggles the
                    ' controls back to their earlier state.
                    IsPasting = False
                    GrdMatrix.UpdateData()
                    GrdMatrix.EndUpdate()
                    EnableDisableControls()
                    GrdMatrix.Selected.Cells.Clear()
                    GrdMatrix.ActiveCell.Activate()
                    GrdMatrix.Select()
                    GrdMatrix.Focus()
                    Exit Sub
                End If
                ' When several cells are selected, only those in the copied column take the value.
                ' A single-cell paste changes only the active cell and does not toggle the
                ' controls or suspend painting.
                If GrdMatrix.Selected.Cells.Count > 1 Then
                    EnableDisableControls()
                    GrdMatrix.BeginUpdate()
                    IsPasting = True
                    For i As Integer = 0 To GrdMatrix.Selected.Cells.Count - 1
                        ' Only the cells of the copied column take the value.
                        If GrdMatrix.Selected.Cells(i).Column.Index <> lastcolindx Then Continue For
                        If IsNumeric(PasteVlaue) Then
                            GrdMatrix.Selected.Cells(i).Value = Val(PasteVlaue)
                        ElseIf IsDate(PasteVlaue) Then
                            GrdMatrix.Selected.Cells(i).Value = PasteVlaue
                        Else
                            GrdMatrix.Selected.Cells(i).Value = PasteVlaue
                        End If
                    Next
                    IsPasting = False
                    GrdMatrix.UpdateData()
                    GrdMatrix.EndUpdate()
                    EnableDisableControls()
                    GrdMatrix.Selected.Cells.Clear()
                    GrdMatrix.ActiveCell.Activate()
                    GrdMatrix.ActiveCell.Selected = True
                    GrdMatrix.Focus()
                Else
                    IsPasting = True
                    If IsNumeric(PasteVlaue) Then
                        GrdMatrix.ActiveCell.Value = Val(PasteVlaue)
                    ElseIf IsDate(PasteVlaue) Then
                        GrdMatrix.ActiveCell.Value = PasteVlaue
                    Else
                        GrdMatrix.ActiveCell.Value = PasteVlaue
                    End If
                    IsPasting = False
                    GrdMatrix.UpdateData()
                End If
            ElseIf e.Control And e.KeyCode = Keys.Z Or (e.KeyCode = Keys.Delete And GrdMatrix.ActiveCell.IsInEditMode = False) Then
                ' Undo acts only on a cell drawn in blue while not editing; it restores the value
                ' kept in the cell's Tag and commits it.
                If GrdMatrix.ActiveCell.IsInEditMode = False And GrdMatrix.ActiveCell.Appearance.ForeColor = Color.Blue Then
                    GrdMatrix.ActiveCell.Value = GrdMatrix.ActiveCell.Tag
                    GrdMatrix.UpdateData()
                End If
            ElseIf e.KeyCode = Keys.F2 Then
                If mode <> "" Then
                    e.Handled = True
                    Exit Sub
                End If
                colname = GrdMatrix.ActiveCell.Column.ToString
                If GrdMatrix.ActiveCell.Column.Index < 2 Or GrdMatrix.ActiveCell.Column.Index > 13 Or GrdMatrix.ActiveCell.Column.Index = 12 Then
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
                GrdMatrix.PerformAction(UltraGridAction.EnterEditMode)
                If GrdMatrix.ActiveCell.IsInEditMode = True Then
                    GrdMatrix.ActiveCell.SelStart = GrdMatrix.ActiveCell.Text.Length
                End If
                e.Handled = True
            ElseIf (e.KeyCode = Keys.A Or e.KeyCode = Keys.P) And GrdMatrix.ActiveCell Is Nothing = False And mode <> "view" Then
                If GrdMatrix.ActiveCell.Column.ToString.ToLower = "disc type" Then
                    If e.KeyCode = Keys.A Then
                        GrdMatrix.ActiveCell.SetValue("Amount", False)
                    ElseIf e.KeyCode = Keys.P Then
                        GrdMatrix.ActiveCell.SetValue("Perc", False)
                        If IsDBNull(GrdMatrix.ActiveCell.Row.Cells("Disc Value").Value) = False Then
                            If GrdMatrix.ActiveCell.Row.Cells("Disc Value").Value > 99 Then
                                GrdMatrix.ActiveCell.Row.Cells("Disc Value").SetValue(0, False)
                            End If
                        End If
                    End If
                    Exit Sub
                End If
            ElseIf (e.KeyCode = Keys.Y Or e.KeyCode = Keys.N) And GrdMatrix.ActiveCell Is Nothing = False And mode <> "view" Then
                If GrdMatrix.ActiveCell.Column.ToString.ToLower = "applies online" Then
                    If e.KeyCode = Keys.Y Then
                        GrdMatrix.ActiveCell.SetValue("Yes", False)
                    ElseIf e.KeyCode = Keys.N Then
                        GrdMatrix.ActiveCell.SetValue("No", False)
                    End If
                    Exit Sub
                ElseIf GrdMatrix.ActiveCell.Column.ToString.ToLower = "active status" Then
                    If e.KeyCode = Keys.Y Then
                        GrdMatrix.ActiveCell.SetValue("Yes", False)

                    ElseIf e.KeyCode = Keys.N Then
                        GrdMatrix.ActiveCell.SetValue("No", False)

                    End If
                    Exit Sub
                End If
            ElseIf (e.KeyCode = Keys.F12 And e.Control And e.Shift) Then
                ' Ctrl+Shift+F12 flips GoBelow and GoNext together, which switches how Enter moves
                ' through the grid.
                GoBelow = Not GoBelow
                GoNext = Not GoNext
            ElseIf e.KeyCode = Keys.Back Then
                ' Backspace on a non-null cell that is not being edited enters edit mode, puts the
                ' caret at the end and sends a Backspace. This removes the last character, so
                ' "125" becomes "12".
                If GrdMatrix.ActiveCell Is Nothing Then Exit Sub
                If mode <> "view" Then
                    If IsDBNull(GrdMatrix.ActiveCell.Value) Then Exit Sub
                    If GrdMatrix.ActiveCell.IsInEditMode = False Then
                        If GrdMatrix.ActiveCell.CanEnterEditMode Then
                            GrdMatrix.PerformAction(UltraGridAction.EnterEditMode)
                            GrdMatrix.ActiveCell.SelStart = GrdMatrix.ActiveCell.Text.Length
                            SendKeys.Send("{BACKSPACE}")
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The catch clears IsPasting and runs EnableDisableControls again if btnUpdate was
            ' left disabled by a paste that failed midway. It then ends any open BeginUpdate
            ' before showing and logging the message.
            IsPasting = False
            If btnUpdate.Enabled = False Then
                EnableDisableControls()
            End If
            If GrdMatrix.IsUpdating = True Then GrdMatrix.EndUpdate()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Matrix Extension")
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmMatrixExtension", "Grid Keydown Event", False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Typing a printable character on a cell that is not being edited enters edit mode and
    ''' replaces the whole text with that character, so typing overwrites the cell instead of being
    ''' ignored.
    ''' </summary>
    Private Sub GrdMatrix_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GrdMatrix.KeyPress
        Try
            ' On the filter row, edit mode is entered and the key passes through unchanged, so the
            ' filter text is typed normally.
            If GrdMatrix.ActiveRow Is GrdMatrix.Rows.FilterRow Then
                GrdMatrix.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
                Return
            End If
            If mode = "view" Then
                e.Handled = True
                Return
            End If
            If GrdMatrix.ActiveCell Is Nothing Then Return

            Dim targetGrid As UltraGrid = Nothing
            Dim targetCell As UltraGridCell = Nothing

            If TypeOf (sender) Is UltraGrid Then
                targetGrid = CType(sender, UltraGrid)
            End If
            If targetGrid IsNot Nothing Then
                targetCell = targetGrid.ActiveCell
            End If

            ' Typing in Disc Value is refused until Disc Type has text, because the type decides
            ' how the value is read.
            If targetCell.Column.Key = "Disc Value" AndAlso targetCell.Row.Cells("Disc Type").Text = "" Then
                e.Handled = True
                MsgBox("Select Discount type and then enter value")
            ElseIf targetCell IsNot Nothing AndAlso _
            Not targetCell.IsInEditMode AndAlso _
            targetCell.CanEnterEditMode AndAlso _
            Not Char.IsControl(e.KeyChar) Then

                ' We need to activate editing mode
                targetGrid.PerformAction(UltraGridAction.EnterEditMode)

                ' Make sure the EnterEditMode actually worked (the cell could refuse to enter edit mode, etc.)
                If targetGrid.ActiveCell Is targetCell AndAlso targetCell.IsInEditMode Then
                    Dim editor As EmbeddableEditorBase = GrdMatrix.ActiveCell.EditorResolved

                    ' Some editors (e.g. checkbox) do not support selecting text
                    If editor.SupportsSelectableText Then
                        editor.SelectionStart = 0

                        editor.SelectionLength = editor.TextLength

                        ' Replace the selected text with the keychar unless we're using a masked editor in which case
                        ' we just want the new key to 'overwrite' the one at the current position.
                        If TypeOf editor Is EditorWithMask Then
                            ' Masked editors have their selection cleared, and e.Handled stays
                            ' False, so the grid still types the key into the mask.
                            editor.SelectedText = String.Empty
                        Else
                            ' Other editors receive the character directly, and e.Handled keeps
                            ' the same key from being typed a second time.
                            editor.SelectedText = New String(e.KeyChar, 1)
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Eat it
        End Try
    End Sub

#Region "Others"
    ''' <summary>
    ''' The grid, GrdHead and four buttons have their Enabled state flipped rather than set. Calls
    ''' must therefore come in pairs to restore the first state, and KeyDown's catch checks
    ''' btnUpdate.Enabled to tell whether a pair was left unfinished.
    ''' </summary>
    Sub EnableDisableControls()
        GrdMatrix.Enabled = Not GrdMatrix.Enabled
        btnUpdate.Enabled = Not btnUpdate.Enabled
        btnView.Enabled = Not btnView.Enabled
        btnedit.Enabled = Not btnedit.Enabled
        GrdHead.Enabled = Not GrdHead.Enabled
        btnExport.Enabled = Not btnExport.Enabled
    End Sub
#End Region

End Class
