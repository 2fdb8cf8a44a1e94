' A WinForms screen for looking up an item's transaction history. Filter choices are made in a
' two-column header grid, GrdHdr, and each choice is copied into the ItemTrans object ClsBus.
' ClsBus then builds the query whose result fills the detail grid, grdDetails. Setup runs once, on
' the first Activated event, and must fill ClsBus before LoadHeader builds the header rows from
' it. Several handlers find header rows by their position in LoadHeader's row order (row 4 item,
' rows 4 to 10 cleared, row 10 stock). Ctrl+Shift+F12 switches ClsBus.PropInvType between 1 and 2,
' and the form caption records which one is active.
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Public Class frmItemTranHistory
    ''' <summary>
    ''' Holds every filter selection behind the header grid. The grid cells only show names, while
    ''' the codes used by the query live here, so any handler that changes a header cell must also
    ''' set the matching property.
    ''' </summary>
    Private ClsBus As ItemTrans
    Private WithEvents ModWndw As Form
    ''' <summary>
    ''' Replaced with a new data source on every LoadHeader call, which discards whatever the header
    ''' grid showed before.
    ''' </summary>
    Private WithEvents DtSrcHead As Infragistics.Win.UltraWinDataSource.UltraDataSource
    ''' <summary>
    ''' Activated fires each time the form regains focus, so the Static flag limits setup to the
    ''' first time. Finally sets the flag even when setup fails, and in that case the Catch has
    ''' already closed the form.
    ''' </summary>
    Private Sub frmItemTranHistory_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Static setupDone As Boolean
        If Not setupDone Then
            Try
                DateEditor.FormatString = "dd/MM/yyyy"
                DateEditor.MaskInput = "dd/mm/yyyy"
                DateEditor.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
                panBottom.Appearance.BackColor = Color.White
                ClsBus = New ItemTrans
                ' Starts at 1; the Ctrl+Shift+F12 handler switches it between 1 and 2.
                ClsBus.PropInvType = 1
                ' The active department code becomes the starting department. LoadHeader later
                ' uses it to look up the department name shown in the header.
                VertID = Con.GetValueFromTbl("select mtm_type_code from med_type_master where mtm_type_active ='Y'", True, Nothing, 30)
                ClsBus.PropDepartment = VertID
                ' Built from a fixed prefix plus a number read from med_seq_mast; for example, a
                ' stored value of 3 gives "mih_category_3".
                ClsBus.PropCatHdr = "mih_category_" & Convert.ToString(Con.GetValueFromTbl("Select msqm_tran_slno from med_seq_mast where msqm_tran_type='CAHIS'", True, Nothing, 30))
                ClsBus.PropCompid = CStr(COMPID)
                ClsBus.PropCompName = Con.GetValueFromTbl("select mc_name from med_company where mc_id = " & COMPID, True, Nothing, 30)
                ClsBus.PropDiviid = CStr(DIVIID)
                ClsBus.PropDiviName = Con.GetValueFromTbl("select md_name from med_Division where md_id = " & DIVIID, True, Nothing, 30)
                ' Location starts as "0" with an all-locations label, while company and division
                ' come from the global ids set before the form opens.
                ClsBus.PropLocid = "0"
                ClsBus.ProplocName = "<All Locations>"
                ' Order matters here. LoadHeader reads the names and department code just stored
                ' in ClsBus, and the resize comes after it because the header height depends on
                ' how many header rows are visible.
                LoadHeader()
                columnHeader()
                frmItemTranHistory_Resize(sender, e)
                ' Row 4 is "Barcode/Item Name" in LoadHeader's order, so focus starts on the only
                ' value cell that accepts typing.
                GrdHdr.ActiveRow = GrdHdr.Rows(4)
                GrdHdr.ActiveCell = GrdHdr.ActiveRow.Cells(1)
                GrdHdr.ActiveCell.Activate()
                GrdHdr.Focus()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Item transaction history")
                Me.Close()
            Finally
                setupDone = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The caption text itself is the mode flag: mixed case means type 1 and upper case means type
    ''' 2. If the caption matches neither string, the key does nothing.
    ''' </summary>
    Private Sub frmItemTranHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift = True And e.Control = True And e.KeyCode = Keys.F12 Then
            If Me.Text = "Item Transaction History" Then
                Me.Text = "ITEM TRANSACTION HISTORY"
                ClsBus.PropInvType = 2
                ' LoadHeader must run before ClearHeader, because ClearHeader writes to header
                ' rows 4 to 10 and those rows only exist after the rebuild. Company, division,
                ' location and department are rebuilt from ClsBus and so carry over; columnHeader
                ' empties the detail grid.
                LoadHeader()
                ClearHeader()
                columnHeader()
            ElseIf Me.Text = "ITEM TRANSACTION HISTORY" Then
                Me.Text = "Item Transaction History"
                ClsBus.PropInvType = 1
                LoadHeader()
                ClearHeader()
                columnHeader()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stacks three panels: the filter panel holding the header grid at the top, the fixed 75-pixel
    ''' bottom panel, and the middle panel with the detail grid taking the height left over.
    ''' </summary>
    Private Sub frmItemTranHistory_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        PanArea.Location = New Point(0, 0)
        PanArea.Height = Me.Height
        PanArea.Width = Me.Width
        PanTop.Location = New Point(1, 0)
        ' Allows 23 pixels per visible header row; for example, 11 rows with Department hidden
        ' gives 10 × 23 = 230. With no rows yet, the grid keeps its designer height.
        If GrdHdr.Rows.Count > 0 Then GrdHdr.Height = GrdHdr.Rows.VisibleRowCount * 23
        PanTop.Height = GrdHdr.Height
        PanTop.Width = PanArea.Width
        GrdHdr.Width = PanTop.Width
        GrdHdr.Location = New Point(1, 0)
        panBottom.Height = 75
        panBottom.Width = PanArea.Width
        panBottom.Location = New Point(0, Me.Height - 75)
        ' A hidden filter panel counts as zero height, as in BtnFilter_Click.
        PanMid.Height = PanArea.Height - IIf(PanTop.Visible, PanTop.Height, 0) - panBottom.Height - 2
        PanMid.Width = PanArea.Width
        PanMid.Location = New Point(1, IIf(PanTop.Visible, PanTop.Height, 0))
        ' For example, a form 700 high with a visible 230-pixel filter panel gives a middle panel
        ' of 700 − 230 − 75 − 2 = 393.
        grdDetails.Height = PanMid.Height
        grdDetails.Width = PanMid.Width
        grdDetails.Location = New Point(1, 0)
    End Sub
    ''' <summary>
    ''' Column key "0" is the label column that LoadHeader creates. When a label cell becomes
    ''' active, the grid performs its AboveCell navigation action.
    ''' </summary>
    Private Sub GrdHdr_AfterCellActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrdHdr.AfterCellActivate
        Dim Grd As UltraGrid = CType(sender, UltraGrid)
        If Grd.Rows.Count > 0 Then
            If Not Grd.ActiveCell Is Nothing And Grd.ActiveCell.Column.Key = "0" Then
                Grd.PerformAction(UltraGridAction.AboveCell)
            End If
        End If
    End Sub
    ''' <summary>
    ''' For the two date rows only, a bad value is quietly rolled back and edit mode is left,
    ''' instead of raising the grid's data error. Other rows keep the default error handling.
    ''' </summary>
    Private Sub GrdHdr_CellDataError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs) Handles GrdHdr.CellDataError
        If GrdHdr.ActiveRow.Cells(0).Text = "From Date" Then
            e.RaiseErrorEvent = False
            e.RestoreOriginalValue = True
            e.StayInEditMode = False
        ElseIf GrdHdr.ActiveRow.Cells(0).Text = "To Date" Then
            e.RaiseErrorEvent = False
            e.RestoreOriginalValue = True
            e.StayInEditMode = False
        End If
    End Sub
    ''' <summary>
    ''' Runs whenever GrdHdr gets a new data source, so every LoadHeader call repeats it. Row
    ''' behaviour is chosen by label text, so renaming a label in LoadHeader must be matched here
    ''' and in GrdHdr_KeyDown.
    ''' </summary>
    Private Sub GrdHdr_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles GrdHdr.InitializeLayout
        FormatGridLayout(GrdHdr, False, False, False, True, True, False, False, True, False, False)
        ' Labels can be made active but never edited.
        GrdHdr.DisplayLayout.Bands(0).Columns(0).CellActivation = Activation.ActivateOnly
        For Each MyRow As UltraGridRow In GrdHdr.Rows
            ' Date rows use the shared DateEditor, with the dd/MM/yyyy format set during setup,
            ' and keep the grid's default activation.
            If MyRow.Cells(0).Text = "From Date" Or MyRow.Cells(0).Text = "To Date" Then
                MyRow.Cells(1).Style = ColumnStyle.EditButton
                MyRow.Cells(1).EditorComponent = DateEditor
            ElseIf MyRow.Cells(0).Text = "Category" Then
                MyRow.Cells(1).Activation = Activation.ActivateOnly
            ElseIf MyRow.Cells(0).Text = "Department" Then
                ' The Department row is hidden when exactly one department is active. Hiding it
                ' also lowers the visible row count that the resize code uses for the header
                ' height.
                If Con.GetValueFromTbl("select count(*) from med_type_master where mtm_type_active ='Y'", True, Nothing, 30) = 1 Then
                    MyRow.Hidden = True
                End If
                MyRow.Cells(1).Activation = Activation.ActivateOnly
            ElseIf MyRow.Cells(0).Text = "Barcode/Item Name" Then
                ' Only the item cell takes typed text; the other values are filled from pick lists
                ' or the date editor.
                MyRow.Cells(1).Activation = Activation.AllowEdit
            Else
                MyRow.Cells(1).Activation = Activation.ActivateOnly
            End If
        Next
    End Sub
    ''' <summary>
    ''' Enter or F2 acts on the active header row, choosing what to do from the row's label text.
    ''' Delete, when the cell is not being edited, clears that row's choice.
    ''' </summary>
    Private Sub GrdHdr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GrdHdr.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.F2 Then
            If GrdHdr.ActiveRow Is Nothing Then Exit Sub
            If GrdHdr.ActiveRow.Cells(0).Text = "Company" Then
                Dim TmpLOV As New ClsLOV
                ' The code treats an empty res as no choice. Otherwise res holds the chosen row's
                ' fields, joined by the separator split on below.
                TmpLOV.ShowLov(ClsBus.getCompList, Me, "Company Details", "", False, "", "")
                If TmpLOV.res <> "" Then
                    Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                    ClsBus.PropCompid = RetVal(0)
                    ClsBus.PropCompName = RetVal(1)
                    GrdHdr.ActiveRow.Cells(1).Value = RetVal(1)
                    ' A new company resets division and location to their all-values entries.
                    ' Those are written into the rows at +1 and +2 by position, so LoadHeader must
                    ' keep Company, Division and Location in that order.
                    ClsBus.PropDiviid = "0"
                    ClsBus.PropDiviName = "<All Division>"
                    GrdHdr.Rows(GrdHdr.ActiveRow.Index + 1).Cells(1).Value = ClsBus.PropDiviName
                    ClsBus.PropLocid = "0"
                    ClsBus.ProplocName = "<All Location>"
                    GrdHdr.Rows(GrdHdr.ActiveRow.Index + 2).Cells(1).Value = ClsBus.ProplocName
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    e.Handled = True
                Else
                    ' When the list is cancelled, the key is suppressed so the grid does not also
                    ' act on it; the active cell stays put.
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                TmpLOV = Nothing
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "Division" Then
                Dim TmpLOV As New ClsLOV
                TmpLOV.ShowLov(ClsBus.getDiviList, Me, "Division Details", "", False, "", "")
                If TmpLOV.res <> "" Then
                    Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                    ClsBus.PropDiviid = RetVal(0)
                    ClsBus.PropDiviName = RetVal(1)
                    GrdHdr.ActiveRow.Cells(1).Value = RetVal(1)
                    ' Unlike a company change, picking a division leaves the current location
                    ' choice unchanged.
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    e.Handled = True
                Else
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                TmpLOV = Nothing
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "Location" Then
                Dim TmpLOV As New ClsLOV
                TmpLOV.ShowLov(ClsBus.getLocaList, Me, "Location Details", "", False, "", "")
                If TmpLOV.res <> "" Then
                    Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                    ClsBus.PropLocid = RetVal(0)
                    ClsBus.ProplocName = RetVal(1)
                    GrdHdr.ActiveRow.Cells(1).Value = RetVal(1)
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    e.Handled = True
                Else
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                TmpLOV = Nothing
                ' Runs whether or not a location was picked, so any item, category, distributor,
                ' manufacturer or date choice is wiped even when the list is cancelled.
                Call ClearHeader()
            ElseIf GrdHdr.ActiveRow.Cells(0).Text.Contains("Department") Then
                Dim TmpLOV As New ClsLOV
                TmpLOV.ShowLov(ClsBus.getDepList, Me, "Department", "", False, "", "")
                If TmpLOV.res <> "" Then
                    Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                    ' The second field is stored as the department and the first field is shown in
                    ' the cell.
                    ClsBus.PropDepartment = RetVal(1)
                    GrdHdr.ActiveRow.Cells(1).Value = RetVal(0)
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    e.Handled = True
                Else
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                TmpLOV = Nothing
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "Distributor" Then
                ' Clearing runs before the list opens. Choosing a distributor therefore always
                ' discards the item, category, manufacturer and date selections, even if the list
                ' is then cancelled.
                Call ClearHeader()
                Dim TmpLOV As New ClsLOV
                TmpLOV.ShowLov(ClsBus.getSuppList, Me, "Distributor Details", "", False, "", "")
                If TmpLOV.res <> "" Then
                    Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                    ' The second field is stored as the distributor code, and the first field is
                    ' both stored as the name and shown.
                    ClsBus.PropSuppCode = RetVal(1)
                    ClsBus.PropSuppName = RetVal(0)
                    GrdHdr.ActiveRow.Cells(1).Value = RetVal(0)
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    e.Handled = True
                Else
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                TmpLOV = Nothing
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "Manufacturer" Then
                Dim TmpLOV As New ClsLOV
                TmpLOV.ShowLov(ClsBus.getManufacList, Me, "Manufacturer Details", "", False, "", "")
                If TmpLOV.res <> "" Then
                    Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                    ' Only the code, from the second field, is stored in ClsBus; the name in the
                    ' first field is shown in the cell but not stored.
                    ClsBus.PropManufactCode = RetVal(1)
                    GrdHdr.ActiveRow.Cells(1).Value = RetVal(0)
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    e.Handled = True
                Else
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                TmpLOV = Nothing
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "From Date" Then
                '--- if the cell in the grid is in edit mode, update the
                '    control with the contents of the edit control. If the
                '    value of the control is valid, then exit the edit mode
                '    so the control's value will be propagated to the grid.
                '    Otherwise, remain in edit mode.
                '---
                Try
                    ' In edit mode with a valid date, Enter commits the cell, copies its text into
                    ' PropFromDate and moves on. An invalid date blanks PropFromDate and leaves
                    ' the cell in edit mode. Outside edit mode, Enter only moves on, so
                    ' PropFromDate keeps its earlier value.
                    If GrdHdr.ActiveCell.IsInEditMode Then
                        Dim eb As Infragistics.Win.EmbeddableEditorBase
                        eb = GrdHdr.ActiveCell.EditorResolved
                        If eb.IsValid Then
                            GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                            ClsBus.PropFromDate = GrdHdr.ActiveCell.Text
                            GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                        Else
                            ClsBus.PropFromDate = ""
                        End If
                    Else
                        GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    End If
                Catch ex As Exception
                End Try
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "To Date" Then
                Try
                    ' Mirrors the From Date branch, with PropToDate as the target.
                    If GrdHdr.ActiveCell.IsInEditMode Then
                        Dim eb As Infragistics.Win.EmbeddableEditorBase = GrdHdr.ActiveCell.EditorResolved
                        If eb.IsValid Then
                            GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                            ClsBus.PropToDate = GrdHdr.ActiveCell.Text
                            GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                        Else
                            ClsBus.PropToDate = ""
                        End If
                    Else
                        GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                    End If
                Catch ex As Exception
                End Try
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "Barcode/Item Name" Then
                ' Typed text is looked up with Barcode_Scanning. An empty cell opens the product
                ' list instead.
                If GrdHdr.ActiveRow.Cells(1).Text.Trim <> "" Then
                    ' Returns at once when the cell still shows the name of the item chosen from
                    ' the list. Pressing Enter again therefore does not rescan or reload.
                    If ClsBus.PropItemName = GrdHdr.ActiveRow.Cells(1).Text Then Exit Sub
                    Dim tmpItem As Hashtable = Barcode_Scanning(GrdHdr.ActiveRow.Cells(1).Text.Trim, ClsBus.PropCompid, ClsBus.PropDiviid, ClsBus.PropLocid)
                    ' An empty table means no match. A match supplies the "Type" and "CODE"
                    ' entries, and "ROWID" only sometimes.
                    If tmpItem.Count > 0 Then
                        ClsBus.PropBarType = tmpItem("Type")
                        ClsBus.PropBarCode = GrdHdr.ActiveRow.Cells(1).Text.Trim
                        ' When "ROWID" is missing, PropRowID keeps whatever value it had before.
                        If tmpItem.ContainsKey("ROWID") Then ClsBus.PropRowID = tmpItem("ROWID")
                        ClsBus.PropItemCode = tmpItem("CODE")
                        tmpItem.Clear()
                        ' A successful scan loads the transactions at once, without the Load
                        ' button.
                        LoadTransactions()
                    Else
                        MsgBox("Barcode not found :" & GrdHdr.ActiveRow.Cells(1).Text.Trim, MsgBoxStyle.Exclamation, "Item transaction history")
                        GrdHdr.ActiveRow.Cells(1).SetValue("", False)
                        Exit Sub
                    End If
                Else
                    Dim TmpLOV As New ClsLOV
                    ' Starts from the full product list, since the empty string is passed as the
                    ' search text.
                    TmpLOV.ShowLov(ClsBus.GetItemList(""), Me, "Products List", "mih_prodtype", False, "", "")
                    If TmpLOV.res <> "" Then
                        Dim RetVal() As String = Regex.Split(TmpLOV.res, "GFT@@GFT")
                        ClsBus.PropItemCode = RetVal(0)
                        ClsBus.PropItemName = RetVal(1)
                        GrdHdr.ActiveRow.Cells(1).Value = RetVal(1)
                        GrdHdr.Focus()
                        LoadTransactions()
                        TmpLOV = Nothing
                        e.Handled = True
                        Exit Sub
                    Else
                        TmpLOV = Nothing
                        GrdHdr.Focus()
                        e.Handled = True
                        Exit Sub
                    End If
                End If
            ElseIf GrdHdr.ActiveRow.Cells(0).Text.Contains("Category") Then
                ' Builds the category picker from the current company, division, location and
                ' department, plus the item code made numeric by Val; for example, "123" becomes
                ' 123.
                Dim ctrl As New ClsCategoryBuilder(ClsBus.PropCompid, ClsBus.PropDiviid, ClsBus.PropLocid, _
                ClsBus.PropDepartment, Val(ClsBus.PropItemCode), "", "mih_category_", True)
                ctrl.LoadNewCombinations()
                ' An empty CatCodeselected is treated as cancel. Any selection is shown as "<Multi
                ' Selection>" instead of the separate category names.
                If ctrl.CatCodeselected <> "" Then
                    ClsBus.PropCatCode = ctrl.CatCodeselected
                    ClsBus.PropCatName = "<Multi Selection>"
                    GrdHdr.ActiveRow.Cells(1).Value = "<Multi Selection>"
                    GrdHdr.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextRow)
                Else
                    e.SuppressKeyPress = True
                    GrdHdr.Focus()
                End If
                ctrl = Nothing
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.Delete And GrdHdr.ActiveCell Is Nothing = False AndAlso GrdHdr.ActiveCell.IsInEditMode = False Then
            If GrdHdr.ActiveRow.Cells(0).Text = "Barcode/Item Name" Then
                ' Clears the cell together with the item code, barcode, barcode type and row id,
                ' so the next query no longer filters by item.
                GrdHdr.ActiveRow.Cells(1).SetValue("", False)
                ClsBus.PropItemCode = ""
                ClsBus.PropBarCode = ""
                ClsBus.PropBarType = ""
                ClsBus.PropRowID = ""
            ElseIf GrdHdr.ActiveRow.Cells(0).Text.Contains("Category") Then
                ClsBus.PropCatCode = ""
                ClsBus.PropCatName = ""
                GrdHdr.ActiveRow.Cells(1).Value = ""
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "From Date" Then
                GrdHdr.ActiveRow.Cells(1).SetValue("", False)
                ClsBus.PropFromDate = ""
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "To Date" Then
                GrdHdr.ActiveRow.Cells(1).SetValue("", False)
                ClsBus.PropToDate = ""
            ElseIf GrdHdr.ActiveRow.Cells(0).Text = "Distributor" Then
                GrdHdr.ActiveRow.Cells(1).SetValue("", False)
                ClsBus.PropSuppCode = ""
                ClsBus.PropSuppName = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' When a detail row becomes active, the stock for its item code is shown in the header.
    ''' Group-by rows, and results without an "Item Code" column, are skipped.
    ''' </summary>
    Private Sub grdDetails_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdDetails.AfterRowActivate
        If TypeOf grdDetails.ActiveRow Is UltraGridGroupByRow Then
            Exit Sub
        ElseIf grdDetails.ActiveRow.Cells.Exists("Item Code") = False Then
            Exit Sub
        End If
        If grdDetails.ActiveRow.Cells("Item Code").Text <> "" Then
            ' Row 10 is "Current Stock" in LoadHeader's order.
            GrdHdr.Rows(10).Cells(1).SetValue(ClsBus.GetItemStock(grdDetails.ActiveRow.Cells("Item Code").Text), False)
        End If
    End Sub
    ''' <summary>
    ''' Columns are only formatted when they exist. This handler runs both for the blank template
    ''' from columnHeader and for real results, whose columns come from the ClsBus query.
    ''' </summary>
    Private Sub grdDetails_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdDetails.InitializeLayout
        FormatGridLayout(grdDetails, True, True, True, False, False, True, True, True, False, False)
        With grdDetails.DisplayLayout.Bands(0)
            If .Columns.Exists("Date") Then .Columns("Date").Format = "dd/MM/yyyy"
            If .Columns.Exists("Purchase Rate") Then
                ' The "#.##" format shows at most two decimals and drops trailing zeros; for
                ' example, 1.236 shows as "1.24" and 3 as "3".
                .Columns("Purchase Rate").Format = "#.##"
                .Columns("Purchase Rate").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            End If
            If .Columns.Exists("Selling Rate") Then
                .Columns("Selling Rate").Format = "#.##"
                .Columns("Selling Rate").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            End If
            If .Columns.Exists("Quantity") Then
                .Columns("Quantity").Format = "#.##"
                .Columns("Quantity").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            End If
        End With
    End Sub
    ''' <summary>
    ''' Together with the date handling in GrdHdr_KeyDown, this keeps a header cell in edit mode
    ''' while its editor holds invalid input. When the edit is being cancelled, the exit is allowed
    ''' so the original value can come back.
    ''' </summary>
    Private Sub GrdHdr_BeforeExitEditMode(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeExitEditModeEventArgs) Handles GrdHdr.BeforeExitEditMode
        ' Checks the validity of the edit control's contents
        ' and sets e.Cancel to True if they are not valid, thereby
        ' cancelling the exit from edit mode.
        Dim eb As Infragistics.Win.EmbeddableEditorBase
        eb = GrdHdr.ActiveCell.EditorResolved
        If Not eb.IsValid Then
            If Not e.CancellingEditOperation Then
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub GrdHdr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GrdHdr.KeyPress
        ' Any exception is ignored, leaving the key to the grid's normal handling.
        Try
            If GrdHdr.ActiveRow Is Nothing Then Exit Sub
            If GrdHdr.ActiveCell Is Nothing Then Exit Sub
            Dim Grd As UltraGrid = Nothing, Cel As UltraGridCell = Nothing

            ' Make sure the control that got the key is a UltraGrid.
            If TypeOf sender Is UltraGrid Then
                Grd = CType(sender, UltraGrid)
            End If


            ' Get the active cell, if any.
            '
            If Not (Grd Is Nothing) Then
                Cel = Grd.ActiveCell
            End If

            ' If we found a cell, and it is not in edit mode,
            ' and the user wants to edit it by keying in characters,
            ' and the cell is not solely a drop-down list,
            ' and the key character is not a control character
            ' (e.g. if it's from the Backspace or Escape keys),
            ' then let's enter edit mode and pass the character
            ' to the text box.
            '
            If Not (Cel Is Nothing) AndAlso _
                   Cel.IsInEditMode = False AndAlso _
                   Cel.CanEnterEditMode AndAlso _
                   Not Char.IsControl(e.KeyChar) Then
                Grd.PerformAction(UltraGridAction.EnterEditMode)

                ' Now the cell should be in edit mode, and thus
                ' the edit control active.  If it's not, we won't
                ' assume anything about which control currently
                ' has the focus.
                '
                If Grd.ActiveCell Is Cel AndAlso _
                    Cel.IsInEditMode Then

                    ' Select the whole text of the edit control and replace it
                    ' with the pressed character, since the current KeyPress
                    ' event is swallowed when the cell goes into edit mode.
                    ' A masked editor is only cleared.
                    '
                    Dim ctrl As Infragistics.Win.EmbeddableEditorBase
                    ctrl = GrdHdr.ActiveCell.EditorResolved

                    If ctrl.SupportsSelectableText Then
                        ctrl.SelectionStart = 0
                        ctrl.SelectionLength = ctrl.TextLength
                        If TypeOf ctrl Is Infragistics.Win.EditorWithMask Then
                            ctrl.SelectedText = String.Empty
                        Else
                            ctrl.SelectedText = New String(e.KeyChar, 1)
                            e.Handled = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub
    Private Sub Btnexit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btnexit.Click
        Me.Close()
    End Sub
    Private Sub BtnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFilter.Click
        ' The button caption holds the shown/hidden state. The layout below repeats the resize
        ' logic, the hidden top panel counting as zero height.
        If BtnFilter.Text.Contains("Hide") Then
            PanTop.Visible = False
            BtnFilter.Text = "&Show Filter" & vbCrLf & "F8"
            Call frmItemTranHistory_Resize(sender, e)
        ElseIf BtnFilter.Text.Contains("Show") Then
            PanTop.Visible = True
            BtnFilter.Text = "&Hide Filter" & vbCrLf & "F8"
            Call frmItemTranHistory_Resize(sender, e)
        End If
        ' After the resize call, the layout is worked out again. This pass uses 1-pixel offsets,
        ' places the bottom panel against PanArea and makes it 10 pixels narrower. These values
        ' hold until the next Resize event replaces them.
        PanArea.Location = New Point(1, 1)
        PanArea.Height = Me.Height
        PanArea.Width = Me.Width
        PanTop.Location = New Point(1, 1)
        If GrdHdr.Rows.Count > 0 Then GrdHdr.Height = GrdHdr.Rows.VisibleRowCount * 23
        PanTop.Height = GrdHdr.Height
        PanTop.Width = PanArea.Width
        GrdHdr.Width = PanTop.Width
        GrdHdr.Location = New Point(1, 0)
        panBottom.Height = 75
        panBottom.Width = PanArea.Width - 10
        panBottom.Location = New Point(0, PanArea.Height - 75)
        ' For example, a PanArea height of 700 with the filter hidden gives 700 − (0 + 75) − 2 =
        ' 623.
        PanMid.Height = PanArea.Height - (IIf(PanTop.Visible = True, PanTop.Height, 0) + panBottom.Height) - 2
        PanMid.Width = PanArea.Width
        PanMid.Location = New Point(1, IIf(PanTop.Visible = True, PanTop.Height, 0) + 1)
        grdDetails.Height = PanMid.Height
        grdDetails.Width = PanMid.Width
        grdDetails.Location = New Point(1, 0)
    End Sub
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Try
            If grdDetails.Rows.Count > 0 Then
                ' The blank template from columnHeader is one row of empty strings. In that state
                ' this test fails, and the button shows neither a dialog nor the no-records
                ' message.
                If grdDetails.Rows(0).Cells(0).Value.ToString <> "" Then
                    Dim saveFile As New SaveFileDialog
                    saveFile.Filter = "Excel files (*.xls)|*.xls|All files (*.*)|*.*"
                    saveFile.FilterIndex = 1
                    saveFile.DefaultExt = ".xls"
                    If saveFile.ShowDialog() = DialogResult.OK Then
                        ExlExport.Export(grdDetails, saveFile.FileName)
                        ' Opens the saved file with whatever program the system associates with
                        ' it.
                        System.Diagnostics.Process.Start(saveFile.FileName)
                    End If
                End If
            Else
                MsgBox("No records available" & Space(20), MsgBoxStyle.Exclamation, "Matrix Extension")
            End If
            If grdDetails.Rows.Count > 0 Then
                ' Afterwards, focus goes to the second cell of the first detail row, or back to
                ' the header grid when there are no rows.
                grdDetails.ActiveRow = grdDetails.Rows(0)
                grdDetails.ActiveCell = grdDetails.Rows(0).Cells(1)
                grdDetails.ActiveCell.Selected = True
                grdDetails.Select()
                grdDetails.Focus()
            Else
                GrdHdr.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Item transaction history")
        End Try
    End Sub
    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClear.Click
        ' Empties the detail grid and resets header rows 4 to 10 with their ClsBus values.
        ' Company, division, location and department are kept, and focus returns to the item cell.
        columnHeader()
        ClearHeader()
        GrdHdr.ActiveRow = GrdHdr.Rows(4)
        GrdHdr.ActiveCell = GrdHdr.ActiveRow.Cells(1)
        GrdHdr.Focus()
    End Sub
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        LoadTransactions()
    End Sub
    ''' <summary>
    ''' Called by the Load button and after an item is chosen or scanned. The SQL comes from ClsBus,
    ''' so it reflects whatever selections are current. DoEvents lets pending painting finish before
    ''' the wait cursor appears.
    ''' </summary>
    Public Sub LoadTransactions()
        Try
            Windows.Forms.Application.DoEvents()
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim Dt As DataTable = Con.GetDataTable(ClsBus.GetItemTransaction, Nothing)
            If Dt.Rows.Count > 0 Then
                ' The layout is reset before binding so the new columns are formatted afresh by
                ' grdDetails_InitializeLayout. On an empty result nothing is rebound, and the
                ' earlier rows stay visible.
                grdDetails.DisplayLayout.Reset()
                grdDetails.DataSource = Dt
                grdDetails.ActiveRow = grdDetails.Rows(0)
                grdDetails.ActiveCell = grdDetails.ActiveRow.Cells(0)
                grdDetails.Select()
                grdDetails.Focus()
            Else
                MsgBox("No transaction found" & Space(20), MsgBoxStyle.Information, "Item Transaction History")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Item transaction history")
            ' Failures are shown and logged, and Finally always puts the normal cursor back.
            Call ErrorHandler.WriteErrorLog(ex.Message, True, "frmItemTranHistory", "LoadTransactions", False, "")
        Finally
            Cursor = System.Windows.Forms.Cursors.Arrow
        End Try
    End Sub
    ''' <summary>
    ''' The query returns one row of empty strings. It gives the detail grid its column headers
    ''' before any search, and serves as the empty state after Clear or a mode switch.
    ''' </summary>
    Sub columnHeader()
        Dim sql As String = "Select ''Date,''[Ref No],''Type,''Name,''[Purchase Rate],''[Selling Rate]," & _
                            "''Quantity,''Amount,''[Invoice No],''[Item Code],''[Item Name],''[Sales Man]," & _
                            "'' [Manufacturer],''[Company],''[Division],''Location"
        Dim Dts As DataTable = Con.GetDataTable(sql, Nothing)
        grdDetails.DisplayLayout.Reset()
        grdDetails.DataSource = Dts
    End Sub
    ''' <summary>
    ''' Builds the 11 header rows in a fixed order that other handlers rely on: Company, Division,
    ''' Location, Department, Barcode/Item Name (4), Category, Distributor, Manufacturer, From Date,
    ''' To Date, Current Stock (10).
    ''' </summary>
    Sub LoadHeader()
        DtSrcHead = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        '--- load the row data
        With DtSrcHead
            .Band.Columns.Add(0, GetType(String))
            .Band.Columns.Add(1, GetType(String))

            .Rows.Add(True, "Company", ClsBus.PropCompName)
            .Rows.Add(True, "Division", ClsBus.PropDiviName)
            .Rows.Add(True, "Location", ClsBus.ProplocName)
            ' The department name is read again on each rebuild, using the code held in
            ' PropDepartment.
            Dim Dep As String = Con.GetValueFromTbl("Select mtm_type_name from med_type_master with(nolock)" & _
                                                      " where mtm_type_code = " & ClsBus.PropDepartment, True, Nothing, 30)
            .Rows.Add(True, "Department", Dep)
            .Rows.Add(True, "Barcode/Item Name", "")
            Dim Catname As String = "Category"
            ' GrdHdr_KeyDown finds this row with Contains("Category") rather than an exact match.
            .Rows.Add(True, Catname, "")
            .Rows.Add(True, "Distributor", "")
            .Rows.Add(True, "Manufacturer", "")
            .Rows.Add(True, "From Date", "")
            .Rows.Add(True, "To Date", "")
            .Rows.Add(True, "Current Stock", "")
        End With
        GrdHdr.DataSource = DtSrcHead
    End Sub
    ''' <summary>
    ''' Resets the item, category, distributor, manufacturer and date selections held in ClsBus.
    ''' Company, division, location and department are left as they are.
    ''' </summary>
    Sub ClearHeader()
        ClsBus.PropSuppCode = ""
        ClsBus.PropSuppName = ""
        ClsBus.PropManufactCode = ""
        ClsBus.PropFromDate = ""
        ClsBus.PropFromDate = ""
        ClsBus.PropToDate = ""
        ClsBus.PropItemCode = ""
        ClsBus.PropItemName = ""
        ClsBus.PropCatCode = ""
        ClsBus.PropCatName = ""
        ClsBus.PropBarCode = ""
        ClsBus.PropBarType = ""
        ClsBus.PropRowID = ""
        ' Covers rows 4 to 10, from Barcode/Item Name to Current Stock; for example, row 5 is
        ' Category and row 8 is From Date. Rows 0 to 3 keep their text.
        For i As Integer = 4 To 10
            GrdHdr.Rows(i).Cells(1).Value = ""
        Next
    End Sub
End Class
