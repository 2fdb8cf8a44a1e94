' Drives the pop-up grid windows of this form and the edit tracking of its main grid, GrdMatrix.
' showMultiselectDialog fills a borderless modal window from a query, and subwndw_load prepares
' that window's grid by its title. In the category picker, the key handler writes the ticked rows
' into CatCom(lastIndex) and closes the window, and the next load ticks those rows again. On
' GrdMatrix, BeforeCellUpdate checks Ean codes and discount values and stores each cell's pre-edit
' value in its Tag. AfterCellUpdate compares against that Tag to set or clear the row's Edited
' flag, while the other handlers keep the row label, saved layout and double-click editing in
' step.
Imports Infragistics.Win
Imports System.Data.SqlClient

Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Acts only while the open pop-up is the category picker, and each handled key sets e.Handled
    ''' so the grid does not process it as well. Column 0 holds the tick (1 or 0), column 1 gives
    ''' the key and column 2 the value stored in CatCom.
    ''' </summary>
    Public Sub Submodwnd_keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If SubModWndw.Text = "Select Categories" Then
            Dim grd As UltraWinGrid.UltraGrid = CType(sender, UltraWinGrid.UltraGrid)

            If e.KeyCode = Keys.Enter Then

                If grd.Rows.Count > 0 Then
                    ' The table is cleared rather than replaced, so Enter rebuilds the selection
                    ' from scratch; Hashtable.Add raises an exception if two ticked rows share a
                    ' column 1 value.
                    If CatCom(lastIndex) Is Nothing Then CatCom(lastIndex) = New Hashtable
                    CatCom(lastIndex).Clear()

                    Dim Rw As UltraWinGrid.UltraGridRow
                    For Each Rw In grd.Rows
                        ' The filter row is skipped so its cells never become part of the
                        ' selection.
                        If Not Rw Is grd.Rows.FilterRow Then
                            If Rw.Cells(0).Value = 1 Then
                                CatCom(lastIndex).Add(Rw.Cells(1).Value, Rw.Cells(2).Value)
                            End If
                        End If
                    Next

                    ' If nothing is ticked, Enter takes the highlighted data row as the only choice.
                    If CatCom(lastIndex).Count = 0 AndAlso grd.ActiveRow IsNot Nothing AndAlso grd.ActiveRow IsNot grd.Rows.FilterRow Then
                        CatCom(lastIndex).Add(grd.ActiveRow.Cells(1).Value, grd.ActiveRow.Cells(2).Value)
                    End If
                End If

                ' Enter closes the window even when the grid has no rows, leaving CatCom untouched
                ' in that case; ShowDialog in showMultiselectDialog returns once the window
                ' closes.
                SubModWndw.Close()
                SubModWndw.Dispose()
                e.Handled = True

            ElseIf e.KeyCode = Keys.Down Then
                grd.PerformAction(UltraWinGrid.UltraGridAction.NextRow)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                grd.PerformAction(UltraWinGrid.UltraGridAction.PrevRow)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Space Then
                If Not grd.ActiveRow Is Nothing Then
                    If Not grd.ActiveRow Is grd.Rows.FilterRow Then
                        If grd.ActiveRow.Cells(0).Value = 1 Then
                            grd.ActiveRow.Cells(0).Value = 0
                        Else
                            grd.ActiveRow.Cells(0).Value = 1
                        End If
                        ' UpdateData commits the toggled tick at once, so a following Enter reads
                        ' the new value.
                        grd.UpdateData()
                    End If
                End If
                e.Handled = True

            ElseIf e.Shift And e.Control And e.KeyCode = Keys.U Then

                ' Ctrl+Shift+U inverts every tick: 0 becomes 1, and any other value, including 1,
                ' becomes 0.
                Dim Rw As UltraWinGrid.UltraGridRow
                For Each Rw In grd.Rows
                    If Rw.Cells(0).Value = 0 Then
                        Rw.Cells(0).Value = 1
                    Else
                        Rw.Cells(0).Value = 0
                    End If
                Next
                grd.UpdateData()
                e.Handled = True

            ElseIf e.Shift And e.Control And e.KeyCode = Keys.A Then
                ' Ctrl+Shift+A clears every tick; it is tested before the plain Ctrl+A branch,
                ' because that test ignores Shift and would otherwise match this combination too.
                Dim Rw As UltraWinGrid.UltraGridRow
                For Each Rw In grd.Rows
                    Rw.Cells(0).Value = 0
                Next
                grd.UpdateData()
                e.Handled = True
            ElseIf e.Control And e.KeyCode = Keys.A Then
                Dim Rw As UltraWinGrid.UltraGridRow
                For Each Rw In grd.Rows
                    Rw.Cells(0).Value = 1
                Next
                grd.UpdateData()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape closes without writing CatCom, so the earlier selection for lastIndex
                ' stays as it was.
                SubModWndw.Close()
                SubModWndw.Dispose()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the category picker and blocks in ShowDialog until the key handler closes it; after
    ''' an Enter on a grid with rows, CatCom(lastIndex) holds the new selection when this returns.
    ''' </summary>
    Public Sub showMultiselectDialog(ByVal qry As String)
        Dim grd As New UltraWinGrid.UltraGrid
        grd.Name = "GrdVw"
        grd.DataSource = Con.GetDataTable(qry, Nothing)

        grd.Dock = DockStyle.Fill
        FormatGridLayout(grd, True, True, True, True, True, False, False, True, True, False)

        SubModWndw = New Form
        SubModWndw.Owner = Me
        SubModWndw.StartPosition = FormStartPosition.Manual
        SubModWndw.ControlBox = False
        ' Size and position are fractions of this form. For a 1000 by 600 form the window is 400
        ' by 240 and placed at (590, 354).
        SubModWndw.Size = New System.Drawing.Size(Width * 40 / 100, Height * 40 / 100)
        SubModWndw.Location = New Point(Width - (Width * 41 / 100), Height - (Height * 41 / 100))
        SubModWndw.Text = "Select Categories"
        SubModWndw.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        SubModWndw.ShowInTaskbar = False
        ' pt comes from ModWndw, not this form, and subwndw_move pins the pop-up to it.
        pt = ModWndw.Location

        AddHandler SubModWndw.Move, AddressOf subwndw_move
        SubModWndw.Controls.Add(grd)
        AddHandler SubModWndw.Load, AddressOf subwndw_load
        AddHandler grd.KeyDown, AddressOf Submodwnd_keydown
        AddHandler grd.KeyPress, AddressOf Grd_keypress
        SubModWndw.ShowDialog()
    End Sub

    ''' <summary>
    ''' Any move of the pop-up is undone by setting its location back to pt; the Move raised by that
    ''' assignment finds the location already equal, so the handler settles after one correction.
    ''' </summary>
    Public Sub subwndw_move(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wndw As Form = CType(sender, Form)
        If wndw.Location <> pt Then wndw.Location = pt
    End Sub
    ''' <summary>
    ''' Chooses the setup by the exact window title, trailing spaces included, so the titles must
    ''' match those set where each window is built; any unlisted title, such as the category
    ''' picker's, falls to the last branch.
    ''' </summary>
    Public Sub subwndw_load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim subwnd As Form = CType(sender, Form)

        If subwnd.Text = "Matrix Extension : New Combinations " Then
            ' In this layout the grid sits inside panel pan1 rather than directly on the form.
            Dim uPanel As Infragistics.Win.Misc.UltraPanel = CType(subwnd.Controls("pan1"), Infragistics.Win.Misc.UltraPanel)
            Dim grd As Infragistics.Win.UltraWinGrid.UltraGrid
            grd = CType(uPanel.ClientArea.Controls("GrdVw"), Infragistics.Win.UltraWinGrid.UltraGrid)

            grd.DisplayLayout.Bands(0).Columns(0).TabStop = False
            grd.DisplayLayout.Bands(0).Columns(2).Hidden = True

            grd.ActiveRow = grd.Rows(0)
            grd.ActiveCell = grd.ActiveRow.Cells(1)
        ElseIf subwnd.Text = "Matrix Extension - New" Then

            Dim grd As UltraWinGrid.UltraGrid
            grd = CType(subwnd.Controls("GrdVw"), UltraWinGrid.UltraGrid)

            Dim Clm As UltraWinGrid.UltraGridColumn
            For Each Clm In grd.DisplayLayout.Bands(0).Columns
                Clm.PerformAutoResize()
                Clm.CellActivation = UltraWinGrid.Activation.NoEdit
                ' Whole-number columns and the Stock column become right-aligned non-negative
                ' integers; Decimal and Double columns become right-aligned with two decimals.
                If Clm.DataType Is GetType(Int32) Or Clm.DataType Is GetType(System.Int32) Or Clm.DataType Is GetType(System.Int64) Or Clm.DataType Is GetType(Int64) Or Clm.Key = "Stock" Then
                    Clm.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    Clm.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.IntegerNonNegative
                ElseIf Clm.DataType Is GetType(System.Decimal) Or Clm.DataType Is GetType(System.Double) Then
                    Clm.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    Clm.Style = UltraWinGrid.ColumnStyle.DoubleNonNegative
                    Clm.Format = "0.00"
                End If

            Next

            ' Starting in edit mode on the filter row's column 1 lets the user type a filter
            ' straight away.
            grd.ActiveCell = grd.Rows.FilterRow.Cells(1)
            grd.Focus()
            If grd.ActiveCell.CanEnterEditMode Then
                grd.PerformAction(UltraWinGrid.UltraGridAction.EnterEditMode)
            End If
        ElseIf subwnd.Text = "Matrix Extension - Edit" Or subwnd.Text = "Matrix Extension: View " Then
            Dim grd As UltraWinGrid.UltraGrid
            grd = CType(subwnd.Controls("GrdVw"), UltraWinGrid.UltraGrid)
            grd.ActiveCell = grd.Rows.FilterRow.Cells(1)
            grd.Focus()
            If grd.ActiveCell.CanEnterEditMode Then
                grd.PerformAction(UltraWinGrid.UltraGridAction.EnterEditMode)
            End If
        Else
            Dim grd As UltraWinGrid.UltraGrid
            grd = CType(subwnd.Controls("GrdVw"), UltraWinGrid.UltraGrid)
            ' Rows whose column 2 value is already in CatCom(lastIndex) are ticked again, so
            ' reopening the picker shows the earlier choice.
            grd.DisplayLayout.Bands(0).Columns(0).Style = UltraWinGrid.ColumnStyle.CheckBox
            grd.DisplayLayout.Bands(0).Columns(2).Hidden = True
            If CatCom(lastIndex) IsNot Nothing Then
                Dim Rw As UltraWinGrid.UltraGridRow
                For Each Rw In grd.Rows
                    If CatCom(lastIndex).ContainsValue(Rw.Cells(2).Value) Then
                        Rw.Cells(0).SetValue(1, False)
                    End If
                Next
            End If
            grd.UpdateData()
            If grd.Rows.Count > 0 Then
                grd.ActiveRow = grd.Rows(0)
                grd.ActiveCell = grd.ActiveRow.Cells(1)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Compares the new value with the Tag captured in BeforeCellUpdate. Edited becomes 1 on a
    ''' change and goes back to 0 when every changed cell of the row is back to what it was. DBNull
    ''' counts as 0 for Int32 and Double columns, so clearing a 0 is not an edit.
    ''' </summary>
    Private Sub GrdMatrix_AfterCellUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles GrdMatrix.AfterCellUpdate
        ' Index -1 (the filter row) is skipped, and so are the Edited and IsDeleted columns,
        ' matched by their hidden ToString text, so setting Edited below does not feed back into
        ' this check.
        If e.Cell.Row.Index = -1 Or e.Cell.Column.ToString = "Edited [hidden]" Or e.Cell.Column.ToString = "IsDeleted [hidden]" Then Exit Sub
        Dim value As String = ""
        If IsDBNull(e.Cell.Value) Then
            If e.Cell.Column.DataType Is GetType(System.Int32) Or e.Cell.Column.DataType Is GetType(System.Double) Then
                value = 0
            Else
                value = ""
            End If
        Else
            value = e.Cell.Value
        End If
        ' Tag and value are compared loosely, so an Int32 Tag of 5 matches the string "5".
        If e.Cell.Tag <> value Then
            e.Cell.Row.Cells("Edited").SetValue(1, False)
        ElseIf e.Cell.Tag = value And e.Cell.Row.Cells("Edited").Value = 1 Then
            ' Edited stays 1 while another cell of the row still differs from its Tag.
            For Each c As UltraWinGrid.UltraGridCell In e.Cell.Row.Cells
                ' A cell with no Tag was never changed and is skipped. A DBNull value is mapped by
                ' its Tag's type, so a String Tag of "" against DBNull counts as unchanged.
                If c.Tag IsNot Nothing AndAlso c.Column.Key <> "Edited" AndAlso c.Tag <> IIf(IsDBNull(c.Value), IIf(TypeOf c.Tag Is String, "", 0), c.Value) Then Exit Sub
            Next
            e.Cell.Row.Cells("Edited").SetValue(0, False)
        End If
    End Sub

    Private Sub GrdMatrix_AfterColPosChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterColPosChangedEventArgs) Handles GrdMatrix.AfterColPosChanged
        Try
            ' Each column move saves the layout under the form's title; a failure is ignored so
            ' that dragging columns is not interrupted.
            Save_layout(GrdMatrix, -1, Me.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GrdMatrix_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrdMatrix.AfterRowActivate
        Try
            If GrdMatrix.Rows.Count <= 0 Then
                lblRowNo.Text = "" : Exit Sub
            End If
            If GrdMatrix.ActiveRow IsNot Nothing Then
                ' The filter row shows as 0. With 11 visible rows and index 4 active the label
                ' reads "5 of 10"; a count of 1 or 0 is shown as is.
                lblRowNo.Text = IIf(GrdMatrix.ActiveRow Is GrdMatrix.Rows.FilterRow, 0, GrdMatrix.ActiveRow.Index + 1) & " of " & IIf(GrdMatrix.Rows.VisibleRowCount <= 1, GrdMatrix.Rows.VisibleRowCount, GrdMatrix.Rows.VisibleRowCount - 1)
            End If
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmMatrixExtension", "GrdMatrix_AfterRowActivate", False, "")
        End Try
    End Sub

    Private Sub GrdMatrix_BeforeCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeCellUpdateEventArgs) Handles GrdMatrix.BeforeCellUpdate
        If e.Cell.Row.Index = -1 Or e.Cell.Column.ToString = "Edited [hidden]" Or e.Cell.Column.ToString = "IsDeleted [hidden]" Then Exit Sub

        ' Ean codes must be unique across the grid, compared trimmed and case-insensitive, with
        ' blanks allowed. On a clash the edit is cancelled and the existing row gets focus, and
        ' the Exit Sub also skips the Tag capture below.
        If e.Cell.Column.Key = "Ean code" Then
            Dim Rw As UltraWinGrid.UltraGridRow
            For Each Rw In GrdMatrix.Rows
                If e.Cell.Row.Index <> Rw.Index And Trim(Rw.Cells("Ean code").Text) <> "" And _
                Trim(Rw.Cells("Ean code").Text.ToUpper) = Trim(e.Cell.Text.ToUpper) Then
                    MsgBox("Ean code " & e.Cell.Text.ToUpper & " already available ")
                    GrdMatrix.ActiveRow = Rw
                    GrdMatrix.ActiveCell = GrdMatrix.ActiveRow.Cells("Ean Code")
                    GrdMatrix.ActiveCell.Selected = True
                    GrdMatrix.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
            Next
        ElseIf e.Cell.Column.Key = "Disc Value" Then
            ' Disc Value cannot be emptied, and in a Perc row it must stay under 100: 99.5 passes,
            ' while 100 is cancelled.
            If IsDBNull(e.NewValue) Then
                e.Cancel = True
            ElseIf GrdMatrix.Rows(e.Cell.Row.Index).Cells("Disc Type").Text = "Perc" And Val(e.NewValue) >= 100 Then
                e.Cancel = True
            End If
        End If

        ' The Tag is captured at the cell's first change, so it keeps the value from before it.
        If e.Cell.Tag Is Nothing Then
            ' A DBNull original becomes 0 in numeric columns and "" in others, the same mapping
            ' AfterCellUpdate uses, so clearing an empty cell reads as unchanged; a cancelled Disc
            ' Value change still reaches here, which only records the unchanged value.
            If e.Cell.Column.DataType Is GetType(System.Int32) Or e.Cell.Column.DataType Is GetType(System.Double) Then
                e.Cell.Tag = IIf(IsDBNull(e.Cell.OriginalValue), 0, e.Cell.OriginalValue)
            Else
                e.Cell.Tag = IIf(IsDBNull(e.Cell.OriginalValue), "", e.Cell.OriginalValue)
            End If
        End If
    End Sub

    Private Sub GrdMatrix_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles GrdMatrix.DoubleClickCell
        Try
            ' Double-click editing is limited to data rows in columns 2 through 18, except column
            ' 12, and never applies in view mode.
            If e.Cell.Row.Index = -1 Or GrdMatrix.ActiveCell.Column.Index < 2 Or GrdMatrix.ActiveCell.Column.Index > 18 Or GrdMatrix.ActiveCell.Column.Index = 12 Or mode = "view" Then
                Exit Sub
            End If
            ' Column 17 takes an image picked from disk; only the file name, without its folder,
            ' is stored, and Edited is set directly.
            If GrdMatrix.ActiveCell.Column.Index = 17 Then
                Dim opnDlg As New OpenFileDialog
                opnDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                opnDlg.Filter = "Image Files(*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF"
                opnDlg.FilterIndex = 2
                opnDlg.RestoreDirectory = True
                If opnDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim img As New System.IO.FileInfo(opnDlg.FileName)
                    GrdMatrix.ActiveCell.Value = img.Name
                    GrdMatrix.Rows(GrdMatrix.ActiveCell.Row.Index).Cells("Edited").SetValue(1, False)
                    GrdMatrix.Update()
                End If
            End If
            ' colname keeps the clicked column's name, then the cell enters edit mode with the
            ' caret after its existing text.
            colname = Trim(e.Cell.Column.ToString)
            GrdMatrix.PerformAction(UltraWinGrid.UltraGridAction.EnterEditMode)
            If GrdMatrix.ActiveCell.IsInEditMode Then e.Cell.SelStart = e.Cell.Text.Length
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Matrix Extension")
        End Try
    End Sub

    Private Sub GrdMatrix_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles GrdMatrix.InitializeLayout
        ' UltraGrid raises InitializeLayout when its data source is bound, so the shared
        ' formatting is applied again after each reload.
        FormatGridLayout(GrdMatrix, True, True, True, False, True, True, False, True, False, True)
    End Sub

End Class
