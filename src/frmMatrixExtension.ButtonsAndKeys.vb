' Drives the form's buttons and keyboard shortcuts for the GrdMatrix grid, backed by the DtMatrix
' table, and the GrdHead header grid. Function keys call the same click handlers as the buttons,
' mostly only when the matching button is enabled. Exit checks DtMatrix for unsaved edits or
' deletions and can save through btnUpdate_Click before closing. Closing is blocked while
' btnUpdate is disabled. The shared mode string blocks filtering and cell hints when it is "view",
' and the checkForExistence flag is raised only around LoadNewCombinations.
Imports System.Windows.Forms
Imports System.IO
Imports Infragistics.Win.UltraWinGrid
Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    Private Sub btnExport_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Try
            If GrdMatrix.Rows.Count > 0 Then
                ' A DBNull Code converts to an empty string, so a grid whose first row has a blank
                ' Code is not exported.
                If (GrdMatrix.Rows(0).Cells("Code").Value).ToString() <> "" Then
                    exportData(GrdMatrix)
                End If
            End If
            ' Focus is restored whether or not the export ran, landing on the second cell of the
            ' first row.
            If GrdMatrix.Rows.Count > 0 Then
                GrdMatrix.ActiveRow = GrdMatrix.Rows(0)
                GrdMatrix.ActiveCell = GrdMatrix.Rows(0).Cells(1)
                GrdMatrix.ActiveCell.Selected = True
                GrdMatrix.Select()
                GrdMatrix.Focus()
            Else
                GrdHead.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Matrix Extension")
        End Try
    End Sub
    Private Sub frmMatrixExtension_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This also cancels the Me.Close calls in Btnexit_Click whenever btnUpdate is disabled at
        ' that moment.
        If btnUpdate.Enabled = False Then
            e.Cancel = True
        End If
        If DuplicateEancode.Visible = True Then
            DuplicateEancode.Close()
        End If
    End Sub
    Private Sub BtnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClear.Click
        ' The prompt appears only when either the table or the grid has rows. Answering No returns
        ' focus without clearing anything.
        If DtMatrix.Rows.Count > 0 Or GrdMatrix.Rows.Count > 0 Then
            If MessageBox.Show("Do you wish to clear ?", "Matrix Extension", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            Else
                GrdMatrix.Focus()
                Exit Sub
            End If
        End If
        Me.Text = "Matrix Extension"
        ' Resetting mode lifts the "view" checks in BtnFilter_Click and
        ' GrdMatrix_AfterCellActivate.
        mode = ""
        columnHeader()
        GrdHeader()
        ' Assumes GrdHeader has built at least two rows; with fewer, Rows(1) throws, and this
        ' handler has no Try.
        GrdHead.ActiveRow = GrdHead.Rows(1)
        GrdHead.ActiveCell = GrdHead.Rows(1).Cells(1)
        GrdHead.ActiveCell.Selected = True
        GrdHead.Select()
        GrdHead.Focus()
    End Sub

    Private Sub frmMatrixExtension_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Plain F4 means edit. Alt+F4 skips this branch because of the Alt test and reaches the
        ' exit branch further down.
        If e.KeyCode = Keys.F4 And e.Alt = False Then
            If btnedit.Enabled = True Then
                btnedit_Click(sender, e)
            End If
        ElseIf e.KeyCode = Keys.F3 Then
            If btnView.Enabled = True Then
                ' F3 runs the filter but is gated on btnView, not btnFilter.
                BtnFilter_Click(sender, e)
            End If
        ElseIf e.KeyCode = Keys.F5 Then
            If btnView.Enabled = True Then
                btnView_click(sender, e)
            End If
        ElseIf e.KeyCode = Keys.F6 Then
            If btnUpdate.Enabled = True Then
                btnUpdate_Click(sender, e)
            End If
        ElseIf e.KeyCode = Keys.F7 Then
            If BtnClear.Enabled = True Then
                BtnClear_Click(sender, e)
            End If
        ElseIf e.KeyCode = Keys.F10 Then
            If btnExport.Enabled = True Then
                btnExport_click(sender, e)
            End If
        ElseIf e.Control = False And e.Shift = False And e.KeyCode = Keys.F12 Then
            If Btnexit.Enabled = True Then
                Btnexit_Click(sender, e)
            End If
        ElseIf e.Alt = True And e.KeyCode = Keys.F4 Then
            e.SuppressKeyPress = True
            ' Unlike F12, Alt+F4 calls the exit handler without checking Btnexit.Enabled.
            Btnexit_Click(sender, e)
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape is left to the grid while a cell is in edit mode; otherwise it acts as Exit.
            If GrdMatrix.ActiveCell IsNot Nothing Then
                If GrdMatrix.ActiveRow.Index <> -1 Then
                    If GrdMatrix.ActiveCell.IsInEditMode = True Then
                        Exit Sub
                    End If
                End If
            End If
            Btnexit_Click(sender, e)
        End If

    End Sub

    Private Sub Btnexit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btnexit.Click
        Try
            Dim exitPrompt As String = ""
            If DtMatrix.Rows.Count > 0 Then
                ' Counts edited rows that are still live, plus saved rows marked deleted. For
                ' example, a new row that was added and then deleted matches neither side, so it
                ' alone raises no save prompt.
                Me.DtMatrix.DefaultView.RowFilter = "(Edited=1 and isDeleted = 0) or (IsNewRow = 0 and isDeleted = 1)"
                If DtMatrix.DefaultView.Count > 0 Then
                    exitPrompt = "Your changes are not updated.." & vbNewLine & "click Yes to save and exit, " & vbNewLine & "No to exit"
                End If
                ' Clears the filter so the default view shows every row again.
                DtMatrix.DefaultView.RowFilter = ""
            End If
            ' The prompt text doubles as the "no changes" flag. The branches below compare against
            ' this exact literal, so changing it means changing every comparison.
            If exitPrompt = "" Then
                exitPrompt = "Do you want exit?"
            End If
            Dim res As DialogResult
            ' Cancel is offered only when there are unsaved changes. The default button is No, so
            ' pressing Enter never saves by accident.
            res = MessageBox.Show(exitPrompt & Space(25), "Matrix Extension", IIf(exitPrompt <> "Do you want exit?", MessageBoxButtons.YesNoCancel, MessageBoxButtons.YesNo), MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            ' Yes with changes saves first, then closes. The close is cancelled by FormClosing if
            ' btnUpdate is disabled afterwards.
            If res = DialogResult.Yes And exitPrompt <> "Do you want exit?" Then
                btnUpdate_Click(sender, e)
                Me.Close()
            ElseIf res = DialogResult.Yes And exitPrompt = "Do you want exit?" Then
                Me.Close()
            ElseIf res = DialogResult.No And exitPrompt <> "Do you want exit?" Then
                Me.Close()
            ElseIf res = DialogResult.No And exitPrompt = "Do you want exit?" Then
                ' No on the plain prompt keeps the form open and focuses the third cell of the
                ' first row.
                If GrdMatrix.Rows.Count > 0 Then
                    GrdMatrix.ActiveRow = GrdMatrix.Rows(0)
                    GrdMatrix.ActiveCell = GrdMatrix.Rows(0).Cells(2)
                    GrdMatrix.ActiveCell.Selected = True
                    GrdMatrix.Select()
                    GrdMatrix.Focus()
                Else
                    GrdHead.Focus()
                End If
            ElseIf res = DialogResult.Cancel Then
                If GrdMatrix.Rows.Count > 0 Then
                    GrdMatrix.ActiveRow = GrdMatrix.Rows(0)
                    GrdMatrix.ActiveCell = GrdMatrix.Rows(0).Cells(2)
                    GrdMatrix.ActiveCell.Selected = True
                    GrdMatrix.Select()
                    GrdMatrix.Focus()
                Else
                    GrdHead.Focus()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Matrix Extension")
            ' The error is shown to the user first and then logged.
            Call WriteErrorLog(ex.Message, True, "frmMatrixExtensions", "BtnExit_Click", False, "")
        End Try
    End Sub

    Private Sub frmMatrixExtension_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        'quotes should not accept...used in query concatenation
        Try
            ' Blocks the double quote, the single quote and the pipe character typed anywhere on
            ' the form.
            If e.KeyChar = Chr(34) Or e.KeyChar = Chr(39) Or e.KeyChar = Chr(124) Then
                e.KeyChar = ""
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Matrix Extension")
        End Try
    End Sub

    Private Sub BtnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        ' Filtering is disabled in view mode.
        If (mode = "view") Then
            Exit Sub
        End If
        ' The flag is true only while LoadNewCombinations runs.
        checkForExistence = True
        LoadNewCombinations()
        checkForExistence = False
        If GrdMatrix.Rows.Count > 0 Then
            GrdMatrix.Focus()
        Else
            GrdHead.Focus()
        End If
    End Sub
    Private Sub GrdMatrix_AfterCellActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrdMatrix.AfterCellActivate
        If GrdMatrix.ActiveCell Is Nothing Then Exit Sub
        ' The filter row and view mode show no hint.
        If GrdMatrix.ActiveRow Is GrdMatrix.Rows.FilterRow Or mode = "view" Then
            lblmsg.Text = ""
            Exit Sub
        End If
        ' The label is restyled on every activation, so the hint always appears in bold red
        ' Verdana.
        lblmsg.Font = New System.Drawing.Font("Verdana", 12, System.Drawing.FontStyle.Bold)
        lblmsg.ForeColor = Color.Red
        Select Case GrdMatrix.ActiveCell.Column.Key
            Case "Disc Type"
                lblmsg.Text = "Discount Type: P = Percentage wise, A = Amount wise"
            Case "Image Path"
                lblmsg.Text = "Double click to select the image path"
            Case "Applies Online"
                lblmsg.Text = "Applies Online: Y = Yes, N = No"
            Case "Active Status"
                lblmsg.Text = "Active Status: Y = Yes, N = No"
            Case Else
                lblmsg.Text = ""
        End Select
    End Sub

    Private Sub GrdMatrix_BeforeColumnChooserDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeColumnChooserDisplayedEventArgs) Handles GrdMatrix.BeforeColumnChooserDisplayed
        ' Refuses to open the column chooser on an empty grid and tells the user why.
        If GrdMatrix.Rows.Count = 0 Then
            MsgBox("There are no records. Select any item and click", MsgBoxStyle.Information, "Matrix Extension")
            e.Cancel = True
        End If
    End Sub

    Private Sub GrdMatrix_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles GrdMatrix.Error
        Try

        Catch ex As Exception

        End Try

    End Sub

    Private Sub GrdMatrix_CellDataError(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs) Handles GrdMatrix.CellDataError
        Try
            ' Invalid cell input is reverted to its previous value instead of raising the grid's
            ' Error event.
            e.RaiseErrorEvent = False
            e.RestoreOriginalValue = True
        Catch ex As Exception

        End Try
    End Sub

End Class
