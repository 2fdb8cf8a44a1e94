' Shapes the item-matrix grid and drives the small modal picker windows that fill the header grid.
' FormatLayout binds DtMatrix to grdmatrix, locks descriptive columns, gives numeric columns a
' floor of 0, hides trailing columns and freezes the first three, then calls LoadLayout.
' btnView_click lists the items that have matrix-extension rows in a borderless grid inside
' ModWndw and shows it modally. modwnd_keydown serves every picker window and chooses its
' behaviour from ModWndw.Text. A chosen code and name are written into grdhead row 1, and the
' matrix is then reloaded through LoadMatrix. The shared fields ModWndw, mode, sql, CatCom,
' cathdr1 and lastIndex link these steps, so a window's caption must be set before its key events
' arrive.
#Region "Imports.. "
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports ColumnStyle = Infragistics.Win.UltraWinGrid.ColumnStyle
Imports Infragistics.Win.UltraWinEditors
Imports System.IO
Imports Infragistics.Win.Misc


#End Region
Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

#Region "local variable"
#End Region

#Region "Methods... "
    ''' <summary>
    ''' Does nothing when DtMatrix has no rows, so the grid keeps whatever it showed before. Columns
    ''' are found both by key and by position, so DtMatrix needs at least 20 columns, including the
    ''' keys "Code", "Name", "Disc Type", "Image Path", "Applies online" and "Active Status". A
    ''' missing key throws and ends up in the Catch block.
    ''' </summary>
    Public Sub FormatLayout()
        Try
            If DtMatrix.Rows.Count > 0 Then
                Grdmatrix.DataSource = DtMatrix

                grdmatrix.DisplayLayout.Bands(0).Columns("Code").CellActivation = Activation.NoEdit
                grdmatrix.DisplayLayout.Bands(0).Columns("Name").CellActivation = Activation.NoEdit
                grdmatrix.DisplayLayout.Bands(0).Columns("Disc Type").CellActivation = Activation.NoEdit
                grdmatrix.DisplayLayout.Bands(0).Columns("Image Path").CellActivation = Activation.NoEdit

                ' The loop covers positions 2 through 19 inclusive. Int32 and Double columns get
                ' numeric editors with a minimum of 0, and every other type gets a plain text
                ' editor.
                For cnt As Int32 = 2 To 19
                    ' Types are compared by their full names, for example "System.Int32" against
                    ' "System.Int32".
                    If grdmatrix.DisplayLayout.Bands(0).Columns(cnt).DataType.ToString = GetType(Int32).ToString Then
                        grdmatrix.DisplayLayout.Bands(0).Columns(cnt).Style = ColumnStyle.Integer
                        grdmatrix.DisplayLayout.Bands(0).Columns(cnt).MinValue = 0
                    ElseIf grdmatrix.DisplayLayout.Bands(0).Columns(cnt).DataType.ToString = GetType(Double).ToString Then
                        grdmatrix.DisplayLayout.Bands(0).Columns(cnt).Style = ColumnStyle.Double
                        grdmatrix.DisplayLayout.Bands(0).Columns(cnt).MinValue = 0
                    Else
                        grdmatrix.DisplayLayout.Bands(0).Columns(cnt).Style = ColumnStyle.Edit
                    End If
                Next
                ' Column 14 is hidden even though the loop above has already styled it.
                grdmatrix.DisplayLayout.Bands(0).Columns(14).Hidden = True
                grdmatrix.DisplayLayout.Bands(0).Columns("Applies online").CellActivation = Activation.NoEdit
                grdmatrix.DisplayLayout.Bands(0).Columns("Active Status").CellActivation = Activation.NoEdit
                ' The value in header row 0, cell 2 decides whether column 18 is visible. A value
                ' of 12 hides it, while 63, 0 or a negative value leaves it shown.
                If grdhead.Rows(0).Cells(2).Value <> 63 And grdhead.Rows(0).Cells(2).Value > 0 Then
                    grdmatrix.DisplayLayout.Bands(0).Columns(18).Hidden = True
                End If
                ' Everything from position 19 onward is hidden, so at most positions 0 to 18 can
                ' appear. Position 19 was styled by the loop but still ends up hidden here.
                For i As Int32 = 19 To grdmatrix.DisplayLayout.Bands(0).Columns.Count - 1
                    grdmatrix.DisplayLayout.Bands(0).Columns(i).Hidden = True
                Next
                For Each Col As Infragistics.Win.UltraWinGrid.UltraGridColumn In grdmatrix.DisplayLayout.Bands(0).Columns
                    ' Only "cat" is matched case-insensitively; the other tests are case-sensitive
                    ' substrings, so "Item Code" or "Cat Name" match too. Matching columns cannot
                    ' be shown or hidden from the column chooser.
                    If Col.Key.ToLower.Contains("cat") Or Col.Key.Contains("Edited") Or Col.Key.Contains("IsNewRow") Or Col.Key.Contains("IsDeleted") Or Col.Key.Contains("Code") Or Col.Key.Contains("Name") Or Col.Key.Contains("GST Tax") Then
                        Col.ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                    End If
                Next
                ' Users cannot delete rows, move, swap or group columns, or select rows, columns
                ' or cells; they can only edit cell values.
                With grdmatrix.DisplayLayout
                    .Bands(0).Columns("Name").CellMultiLine = DefaultableBoolean.True
                    .Override.CellAppearance.TextHAlign = HAlign.Left
                    .Override.CellAppearance.TextVAlign = VAlign.Middle
                    .Override.AllowDelete = DefaultableBoolean.False
                    .Bands(0).Override.AllowColMoving = AllowColMoving.NotAllowed
                    .Bands(0).Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .Bands(0).Override.AllowGroupBy = DefaultableBoolean.False
                    .Override.SelectTypeRow = SelectType.None
                    .Override.SelectTypeCol = SelectType.None
                    .Override.SelectTypeCell = SelectType.None
                    .UseFixedHeaders = True

                    ' The first three columns stay pinned at the left while the grid scrolls
                    ' horizontally, and each header shows a pin button.
                    .Bands(0).Columns(0).Header.Fixed = True
                    .Bands(0).Columns(1).Header.Fixed = True
                    .Bands(0).Columns(2).Header.Fixed = True

                    .Bands(0).Columns(0).Header.FixedHeaderIndicator = FixedHeaderIndicator.Button
                    .Bands(0).Columns(1).Header.FixedHeaderIndicator = FixedHeaderIndicator.Button
                    .Bands(0).Columns(2).Header.FixedHeaderIndicator = FixedHeaderIndicator.Button
                    ' Any column added to the data source later starts hidden.
                    .NewColumnLoadStyle = NewColumnLoadStyle.Hide
                End With
                ' Runs only after every default above is set. It receives the form's current
                ' caption, which the picker handlers change (for example to "Matrix Extension -
                ' View"), so the argument depends on how the form was reached.
                LoadLayout(grdmatrix, -1, Me.Text)
                ' Sized after LoadLayout so the width reflects the multiline Name text as finally
                ' laid out.
                grdmatrix.DisplayLayout.Bands(0).Columns("Name").PerformAutoResize()
            End If
        Catch ex As Exception
            ' Any failure shows a generic message and is logged, and the grid may be left only
            ' partly formatted.
            MsgBox("Layout format failed", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
            WriteErrorLog(ex.Message, True, "frmMatrixExtension", "formatLayout", False, "")
        End Try
    End Sub
    Private Sub frmMatrixExtension_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub
    ''' <summary>
    ''' Sets mode to "view" before anything else. It then clears both the Value and the Tag of the
    ''' item-name cell, so no earlier item's name survives. If the query returns no rows, the
    ''' handler warns and returns before any window is built, and mode stays "view".
    ''' </summary>
    Private Sub btnView_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
        Try
            mode = "view"
            Dim grdView As Infragistics.Win.UltraWinGrid.UltraGrid
            Dim dtview As DataTable

            columnHeader()
            grdhead.Rows(1).Cells(1).Value = "" 'clearing name if previously available
            grdhead.Rows(1).Cells(1).Tag = "" 'clearing name if previously available
            ' Returns each item code once with its item name, limited to items present in
            ' med_matrix_extn and sorted by the second column, the name.
            sql = "Select Distinct mme_item_code as Code,mih_item_name as [Item Name] from med_matrix_extn with (nolock) inner join med_item_hdr with (nolock) on mme_item_code=mih_item_code order by 2"
            grdView = New UltraGrid
            grdView.Name = "GrdVw"

            dtview = Con.GetDataTable(sql, Nothing)

            grdView.DataSource = dtview
            If dtview.Rows.Count = 0 Then
                MsgBox("No records found" & Space(20), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix extension")
                Exit Sub
            End If
            grdView.Dock = DockStyle.Fill

            FormatGridLayout(grdView, True, True, True, True, True, False, False, True, True, False)
            ModWndw = New Windows.Forms.Form
            ModWndw.Owner = Me
            ModWndw.StartPosition = FormStartPosition.Manual
            ModWndw.ControlBox = False
            ' The window is 60% of the form's size and is placed from the form's size alone. For a
            ' 1000 x 800 form it is 600 x 480 at (390, 312).
            ModWndw.Size = New Size(Me.Width * 60 / 100, Me.Height * 60 / 100)
            ModWndw.Location = New Point(Me.Width - Me.Width * 61 / 100, Me.Height - Me.Height * 61 / 100)
            ' The trailing space is part of the caption that modwnd_keydown matches exactly.
            ModWndw.Text = "Matrix Extension: View "
            ModWndw.FormBorderStyle = FormBorderStyle.None
            ModWndw.ShowInTaskbar = False
            pt = ModWndw.Location
            AddHandler ModWndw.Move, AddressOf subwndw_move
            AddHandler ModWndw.Load, AddressOf subwndw_load

            ModWndw.Controls.Add(grdView)
            AddHandler grdView.KeyDown, AddressOf modwnd_keydown
            AddHandler grdView.KeyPress, AddressOf Grd_keypress

            ' ShowDialog blocks until one of the key handlers closes the window. Afterwards, if
            ' the matrix has a first row with a name, focus goes to its third cell (index 2);
            ' otherwise it goes back to the header grid.
            ModWndw.ShowDialog()
            ModWndw.Dispose()

            If grdmatrix.Rows.Count > 0 AndAlso grdmatrix.Rows(0).Cells("Name").Value.ToString <> "" Then
                grdmatrix.ActiveRow = grdmatrix.Rows(0)
                grdmatrix.ActiveCell = grdmatrix.Rows(0).Cells(2)
                grdmatrix.ActiveCell.Selected = True
                grdmatrix.Select()
                grdmatrix.Focus()
            Else
                grdhead.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Matrix Extesion")
            WriteErrorLog(ex.Message, True, "frmMatrixExtension", "BtnView_click", False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Moves activation to the second cell of whichever row became active and selects that cell. It
    ''' returns at once when no row is active.
    ''' </summary>
    Public Sub Grd_AftrRwActvted(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim grditems2 As Infragistics.Win.UltraWinGrid.UltraGrid
        grditems2 = sender
        If grditems2.ActiveRow Is Nothing Then Exit Sub
        grditems2.ActiveRow.Cells(1).Activate()
        grditems2.ActiveCell.Selected = True
    End Sub
    ''' <summary>
    ''' Lets the user type straight into the filter row of a picker grid. If no cell is active, the
    ''' first cell of the active row is activated. The first printable key then enters edit mode and
    ''' replaces the existing filter text, so typing starts a new filter.
    ''' </summary>
    Public Sub Grd_keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim grditems As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell
        grditems = sender
        If grditems.ActiveCell Is Nothing Then
            cell = grditems.ActiveRow.Cells(0)
            grditems.ActiveCell = cell
        Else
            cell = grditems.ActiveCell
        End If
        ' Typing on ordinary data rows is left entirely to the grid's default handling.
        If Not (cell.Row Is grditems.Rows.FilterRow) Then Exit Sub
        If cell IsNot Nothing Then
            ' Don't start edit mode if the key being
            ' pressed is a control character.  
            If Not cell.IsInEditMode AndAlso cell.CanEnterEditMode AndAlso Not Char.IsControl(e.KeyChar) Then
                ' In the KeyPress event handler for the grid,   
                '  
                ' Enter the edit mode and keep this current keystroke  
                '  
                grditems.PerformAction(UltraGridAction.EnterEditMode)

                ' Now check to see that we are in edit mode and  
                ' that the current editor supports selectable text  
                '  
                If cell Is grditems.ActiveCell AndAlso cell.IsInEditMode Then

                    Dim editor As EmbeddableEditorBase = grditems.ActiveCell.EditorResolved

                    ' Check to see that the editor supports selectable text  
                    '  
                    If editor.SupportsSelectableText Then
                        editor.SelectionStart = 0
                        editor.SelectionLength = editor.TextLength

                        ' Mask editors only get their selection cleared, so the masked key still
                        ' goes through. Other editors receive the typed character directly, and
                        ' the event is marked handled so the character is not entered twice.
                        If TypeOf editor Is EditorWithMask Then
                            ' If it is an EditorWithMask, clear the current selection,  
                            ' but don't eat the keystroke. Wouldn't want to eat the  
                            ' masking character.  
                            editor.SelectedText = String.Empty
                        Else
                            ' Set the current value using the character just pressed  
                            '  
                            editor.SelectedText = New [String](e.KeyChar, 1)
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' One handler serves every picker window and branches on the exact caption of ModWndw; a
    ''' window with any other caption ignores all keys. In the list branches, Down and Up jump to
    ''' the last and first row rather than moving one row, and the event is marked handled so the
    ''' grid does not move as well.
    ''' </summary>
    Public Sub modwnd_keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If ModWndw.Text = "Matrix Extension - New" Then
            Dim grdnewnVw As Infragistics.Win.UltraWinGrid.UltraGrid
            grdnewnVw = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            If e.KeyCode = Keys.Enter Then
                If grdnewnVw.ActiveRow Is Nothing Then Exit Sub
                ' Pressing Enter in the filter row picks the last row that passes the filter; with
                ' one match, that match is picked. If nothing passes, nothing is chosen.
                If grdnewnVw.ActiveRow Is grdnewnVw.Rows.FilterRow Then
                    grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                    If grdnewnVw.Rows.FilteredInRowCount = 0 Then Exit Sub
                End If
                ' The name (cell 1) and code (cell 0) go into header row 1. The window closes
                ' before the matrix is loaded for that code.
                grdhead.Rows(1).Cells(1).Value = grdnewnVw.ActiveRow.Cells(1).Value
                grdhead.Rows(1).Cells(2).Value = grdnewnVw.ActiveRow.Cells(0).Value
                ModWndw.Close()
                LoadMatrix(grdhead.Rows(1).Cells(2).Value)
                Me.Text = "Matrix Extension"
            ElseIf e.KeyCode = Keys.Down Then
                grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                grdnewnVw.PerformAction(UltraGridAction.FirstRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape clears mode and renames the window, so any key that arrives before it
                ' closes matches no branch.
                mode = ""
                ModWndw.Text = "Matrix Extension"
                ModWndw.Close()
            End If
        ElseIf ModWndw.Text = "Matrix Extension: View " Then
            Dim grdnewnVw As Infragistics.Win.UltraWinGrid.UltraGrid
            grdnewnVw = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            If e.KeyCode = Keys.Enter Then
                If grdnewnVw.ActiveRow Is Nothing Then Exit Sub
                If grdnewnVw.ActiveRow Is grdnewnVw.Rows.FilterRow Then
                    grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                    If grdnewnVw.Rows.FilteredInRowCount = 0 Then Exit Sub
                End If
                ' The matrix is loaded only when a code is present, but the form caption is set to
                ' View either way.
                If Not grdnewnVw.ActiveRow.Cells(0).Value Is Nothing Then
                    grdhead.Rows(1).Cells(2).Value = grdnewnVw.ActiveRow.Cells(0).Value
                    grdhead.Rows(1).Cells(1).Value = grdnewnVw.ActiveRow.Cells(1).Value
                    LoadMatrix(grdhead.Rows(1).Cells(2).Value)
                End If
                Me.Text = "Matrix Extension - View"
                ModWndw.Close()
            ElseIf e.KeyCode = Keys.Down Then
                grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                grdnewnVw.PerformAction(UltraGridAction.FirstRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                mode = ""
                ModWndw.Text = "Matrix Extension"
                ModWndw.Close()
            End If

        ElseIf ModWndw.Text = "Matrix Extension - Edit" Then
            Dim grdnewnVw As Infragistics.Win.UltraWinGrid.UltraGrid
            grdnewnVw = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            If e.KeyCode = Keys.Enter Then
                If grdnewnVw.ActiveRow Is Nothing Then Exit Sub
                If grdnewnVw.ActiveRow Is grdnewnVw.Rows.FilterRow Then
                    grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                    If grdnewnVw.Rows.FilteredInRowCount = 0 Then Exit Sub
                End If
                If Not grdnewnVw.ActiveRow.Cells(0).Value Is Nothing Then
                    grdhead.Rows(1).Cells(2).Value = grdnewnVw.ActiveRow.Cells(0).Value
                    grdhead.Rows(1).Cells(1).Value = grdnewnVw.ActiveRow.Cells(1).Value
                    ModWndw.Close()
                    ' In this branch the window is closed before LoadMatrix runs, and the second
                    ' Close afterwards finds it already closed.
                    LoadMatrix(grdhead.Rows(1).Cells(2).Value)
                End If
                Me.Text = "Matrix Extension - Edit"
                ModWndw.Close()
            ElseIf e.KeyCode = Keys.Down Then
                grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                grdnewnVw.PerformAction(UltraGridAction.FirstRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape keeps the window's caption and returns focus to the matrix grid.
                mode = ""
                ModWndw.Close()
                grdmatrix.Focus()
            End If
        ElseIf ModWndw.Text = "Matrix Extension : New Combinations " Then
            Dim grdnewnVw As Infragistics.Win.UltraWinGrid.UltraGrid
            grdnewnVw = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            ' Enter opens a multi-select list of categories for the row. The row index is saved in
            ' lastIndex before the dialog runs and is used afterwards. The grid's row order must
            ' match the first dimension of cathdr1, because the row index is used to pick the
            ' category group name.
            If grdnewnVw.ActiveCell Is Nothing Then Exit Sub
            If e.KeyCode = Keys.Enter Then
                lastIndex = grdnewnVw.ActiveRow.Index
                ' Single quotes in the group name are doubled so the name fits inside the SQL
                ' string literal.
                sql = " Select 0 as [Select], mcd_cat_name as Name,mcd_cat_code as Category from med_category_dtl_matrix with (nolock) inner  join med_category_dtl with (nolock) on mcd_cat_code = mcdm_cat_code where mcdm_item_code = " & grdhead.Rows(1).Cells(2).Value & " and mcdm_cat_aname='" & Replace(cathdr1(grdnewnVw.ActiveRow.Index, 0), "'", "''") & "'"
                showMultiselectDialog(sql)
                If CatCom(lastIndex) Is Nothing Then Exit Sub
                grdnewnVw.Rows(lastIndex).Cells(1).Value = ""
                ' The cell shows the selected keys of CatCom for that row. Three keys give "<Multi
                ' Selection>", one key "C12" gives "C12", and no keys leave the cell empty.
                If CatCom(lastIndex).Count > 1 Then
                    grdnewnVw.Rows(lastIndex).Cells(1).Value = "<Multi Selection>"
                Else

                    For Each cmpcode As Object In CatCom(lastIndex).Keys
                        grdnewnVw.Rows(lastIndex).Cells(1).Value = cmpcode.ToString
                    Next
                End If
                ' Commits the changed cell value to the grid's data source before focus moves.
                grdnewnVw.UpdateData()
                If lastIndex = grdnewnVw.Rows.Count - 1 Then
                    ' On the last row, focus moves to the OK button. The button is found by name,
                    ' so the panel must be called "pan1" and the button "btnok".
                    Dim pnl As Infragistics.Win.Misc.UltraPanel = CType(ModWndw.Controls("pan1"), Infragistics.Win.Misc.UltraPanel)
                    Dim btn As Infragistics.Win.Misc.UltraButton = CType(pnl.ClientArea.Controls("btnok"), Infragistics.Win.Misc.UltraButton)
                    btn.Focus()
                End If
                ' After a non-empty choice, the cell below enters edit mode so the user can carry
                ' on down the list.
                If grdnewnVw.Rows(lastIndex).Cells(1).Value.ToString <> "" Then
                    grdnewnVw.PerformAction(UltraGridAction.BelowCellIntoEditMode)
                End If

            ElseIf e.KeyCode = Keys.Delete Then
                ' Delete clears both the displayed value and the stored selection for the active
                ' row. It does nothing if that row has no selection set yet.
                If CatCom(grdnewnVw.ActiveRow.Index) Is Nothing Then Exit Sub
                grdnewnVw.Rows(grdnewnVw.ActiveRow.Index).Cells(1).Value = ""
                CatCom(grdnewnVw.ActiveRow.Index).Clear()
            ElseIf e.KeyCode = Keys.Escape Then
                ' This branch disposes the window itself, unlike the list branches, which leave
                ' disposal to the code that opened the window.
                ModWndw.Close()
                ModWndw.Dispose()
            End If
        ElseIf ModWndw.Text = "Matrix Extension - Select Department" Then
            Dim grdnewnVw As Infragistics.Win.UltraWinGrid.UltraGrid
            grdnewnVw = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            If e.KeyCode = Keys.Enter Then
                If grdnewnVw.ActiveRow Is Nothing Then Exit Sub
                If grdnewnVw.ActiveRow Is grdnewnVw.Rows.FilterRow Then
                    grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                    If grdnewnVw.Rows.FilteredInRowCount = 0 Then Exit Sub
                End If
                ' Column 0 goes to header row 0, cell 1, and column 1 goes to cell 2. Cell 2 is
                ' the value FormatLayout tests against 63 to decide whether column 18 is shown.
                grdhead.Rows(0).Cells(1).Value = grdnewnVw.ActiveRow.Cells(0).Value
                grdhead.Rows(0).Cells(2).Value = grdnewnVw.ActiveRow.Cells(1).Value

                ModWndw.Close()
                ModWndw.Dispose()
                Me.Text = "Matrix Extension"
            ElseIf e.KeyCode = Keys.Down Then
                grdnewnVw.PerformAction(UltraGridAction.LastRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                grdnewnVw.PerformAction(UltraGridAction.FirstRowInGrid)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                mode = ""
                ModWndw.Text = "Matrix Extension"
                ModWndw.Close()
            End If
        End If
    End Sub
#End Region

End Class
