' Builds and loads the category combinations of a matrix item, and drives the header grid that
' picks the item's type and the item itself. Pressing Enter on the header grid opens a borderless
' modal picker, held in ModWndw, that lists either active types or items of the chosen type. The
' header grid keeps the type in row 0 and the item in row 1, with the code in cell 2. btn_Click
' handles the buttons of the window held in ModWndw. On Ok it multiplies the per-category
' selections in CatCom into every combination, matches each against saved MED_MATRIX_EXTN rows,
' and appends one DtMatrix row per combination. It needs CatCom slots beyond TotCatCount for
' intermediate results, and cathdr1 listing category names (column 0) and labels (column 1) in
' CatCom order.
Imports System.Text.RegularExpressions
Imports Infragistics.Win.UltraWinGrid

Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Ok turns the category selections in CatCom into matrix rows and closes both windows. Any
    ''' other button only closes ModWndw. Errors show a message, are logged, and close ModWndw.
    ''' </summary>
    Public Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim btn As Infragistics.Win.Misc.UltraButton
            btn = CType(sender, Infragistics.Win.Misc.UltraButton)

            If btn.Text = "&Ok" Then

                Dim CatCnt As Integer
                Dim dtExist As DataTable
                Dim flag As Boolean
                Dim CatCombination As String
                Dim itemName As String
                Dim catCodes() As String
                Dim comboEntry As DictionaryEntry
                Dim comboLabel As String

                Dim countCom As Integer
                Dim categ As Integer
                Dim passCount As Integer
                Dim cntr As Integer

                Dim resultSlot As Integer

                CatCombination = ""
                comboLabel = ""

                CatCnt = 0
                categ = 0
                cntr = 1
                ' Results go to CatCom slots from TotCatCount upward, one slot per pass, so CatCom
                ' must be sized beyond TotCatCount.
                resultSlot = TotCatCount
                dtExist = New DataTable

                If checkForExistence = True Then
                    ' Saved extension rows for the item are read once here and filtered in memory
                    ' for each combination further down.
                    dtExist = Con.GetDataTable("SELECT MME_RACK,MME_SHELF,MME_BOX,MME_MIN_QTY,MME_MAX_QTY,MME_MIN_DAYS,MME_MAX_DAYS,MME_MIN_VALUE,MME_MAX_VALUE,MME_IMAGE_PATH,HQ_COMB_ID,MME_DISC_TYPE,MME_DISC_VALUE,MME_EANCODE,isnull(mme_applies_online,0) as mme_applies_online,mme_hsn_code,isnull(mme_active_status,0) as mme_active_status,MME_ITEM_CODE,MME_CAT1,MME_CAT2,MME_CAT3,MME_CAT4,MME_CAT5,MME_CAT6,MME_CAT7,MME_CAT8,MME_CAT9,MME_CAT10 FROM MED_MATRIX_EXTN with (nolock) WHERE MME_ITEM_CODE=" & GrdHead.Rows(1).Cells(2).Value, Nothing)
                End If

                ' Records whether any category has a selection, and turns Nothing slots into empty
                ' tables so the Count calls below work on every slot.
                For i = 0 To TotCatCount - 1
                    If CatCom(i) IsNot Nothing Then
                        If CatCom(i).Count > 0 Then
                            flag = True
                        End If
                    Else
                        CatCom(i) = New Hashtable
                    End If
                Next
                If flag = False Then
                    MsgBox("Select atleast one category combination", MsgBoxStyle.Exclamation, "Matrix Extension")
                    Exit Sub
                End If


                ' A category with nothing selected takes every value linked to the item, keyed by
                ' category name with the code as value, so it still multiplies into the
                ' combinations. A repeated name makes Hashtable.Add throw, which ends in the
                ' Loading Failed message.
                For i = 0 To TotCatCount - 1
                    If CatCom(i).Count = 0 Then
                        CatCom(i) = New Hashtable
                        sql = " Select mcd_cat_name,mcd_cat_code as Category from med_category_dtl_matrix with (nolock) " & _
                            "inner  join med_category_dtl with (nolock) on mcd_cat_code = mcdm_cat_code " & _
                            "where mcdm_item_code = " & GrdHead.Rows(1).Cells(2).Value & _
                            " and mcdm_cat_aname='" & Replace(cathdr1(i, 0), "'", "''") & "'"

                        Dim dt As DataTable
                        dt = Con.GetDataTable(sql, Nothing)
                        If dt.Rows.Count > 0 Then
                            For Each itme In dt.Rows
                                CatCom(i).Add(itme(0), itme(1))
                            Next

                        End If

                    End If
                Next



                For i = 0 To TotCatCount - 1
                    If CatCom(i) Is Nothing Then
                        MsgBox("No categories selected", MsgBoxStyle.Exclamation, "Matrix Extension")
                        Exit Sub
                    End If
                Next
                ' Hides Ok and Cancel and shows the message label, then repaints before the long
                ' build, so the buttons cannot be pressed again while it runs.
                Dim Ultrapanel As Infragistics.Win.Misc.UltraPanel
                Ultrapanel = CType(ModWndw.Controls("pan1"), Infragistics.Win.Misc.UltraPanel)
                Ultrapanel.ClientArea.Controls("lblmsg").Visible = True
                Ultrapanel.ClientArea.Controls("btnOk").Visible = False
                Ultrapanel.ClientArea.Controls("btnCancel").Visible = False

                ModWndw.Refresh()
                Me.Cursor = Cursors.WaitCursor
                ' countCom is read from CatCom(1) once, before the loop, and decides for every
                ' pass whether values are paired or only copied.
                If CatCom(cntr) IsNot Nothing Then
                    countCom = CatCom(cntr).Count
                End If

                ' Each pass pairs the previous result (categ, starting at category 0) with the
                ' next category (cntr) into a fresh slot. Example with Colour {Red:11, Blue:12}
                ' and Size {S:21}: pass 0 fills slot TotCatCount with label "Colour header:Red"
                ' plus "Size header:S" mapped to "11,21", and the Blue pair mapped to "12,21". A
                ' third category would then be paired onto these.
                For j = 0 To TotCatCount
                    If resultSlot >= TotCatCount Then
                        CatCom(resultSlot) = New Hashtable
                        CatCom(resultSlot).Clear()
                    End If

                    For Each v In CatCom(categ).Keys
                        If countCom > 0 Then

                            For Each w In CatCom(cntr).Keys
                                CatCombination = CatCom(categ).Item(v) & "," & CatCom(cntr).Item(w)

                                ' The first pass labels both values with their headers from
                                ' cathdr1 column 1. Later passes keep the previous multi-line
                                ' label in v and add one header:value line for the new category.
                                If j = 0 Then
                                    comboLabel = cathdr1(CatCnt, 1) + ":" + v.ToString
                                    comboLabel = comboLabel + vbCrLf + cathdr1(CatCnt + 1, 1) + ":" + w.ToString

                                Else
                                    comboLabel = v.ToString + vbCrLf + cathdr1(CatCnt, 1) + ":" + w.ToString

                                End If


                                ' Labels must be unique within a pass; a duplicate makes Add throw
                                ' and the whole load fails with the error message.
                                CatCom(resultSlot).Add(comboLabel, CatCombination)


                            Next

                        Else
                            ' When nothing is paired, each value is copied across, labelled with
                            ' its header only on the first pass.
                            CatCombination = CatCom(categ).Item(v)
                            If j = 0 Then
                                comboLabel = cathdr1(CatCnt, 1) + ":" + v.ToString
                            Else
                                comboLabel = v.ToString
                            End If

                            CatCom(resultSlot).Add(comboLabel, CatCombination)

                        End If

                    Next


                    ' The new result becomes the left side of the next pass. CatCnt moves past two
                    ' headers after the first pass and one afterwards, which keeps it on the
                    ' header of the category at cntr.
                    categ = resultSlot
                    resultSlot = resultSlot + 1
                    cntr = cntr + 1
                    If j = 0 Then
                        CatCnt = CatCnt + 2
                    Else
                        CatCnt = CatCnt + 1
                    End If

                    passCount = passCount + 1
                    ' Stops after TotCatCount - 1 passes, or after one pass for a single category,
                    ' so resultSlot - 1 points at the last result slot.
                    If passCount > TotCatCount - 2 Then
                        Exit For
                    End If
                Next


                ' resultSlot - 1 is the slot written last and holds the full combinations; each
                ' one becomes a DtMatrix row. Rows come in Hashtable enumeration order, which is
                ' not sorted.
                If CatCom(resultSlot - 1).Count > 0 Then
                    itemName = Con.GetValueFromTbl("select mih_item_name from med_item_hdr with (nolock) where mih_item_code=" & GrdHead.Rows(1).Cells(2).Value, True, Nothing, 30)

                    For Each kvp As Object In CatCom(resultSlot - 1)
                        comboEntry = CType(kvp, DictionaryEntry)
                        Dim row As DataRow
                        row = DtMatrix.NewRow()
                        row("code") = GrdHead.Rows(1).Cells(2).Value
                        ' The row name puts the item name on the first line, followed by the
                        ' multi-line combination label.
                        row("name") = itemName + vbCrLf & comboEntry.Key
                        Dim catIndx As Integer
                        Dim readItm As Integer
                        readItm = 17
                        catIndx = 1

                        Dim sqlFilter As String
                        sqlFilter = " MME_ITEM_CODE = " & GrdHead.Rows(1).Cells(2).Value
                        ' The combination value holds one code per category in pairing order. ptr1
                        ' walks these codes while the loop walks the non-empty header names, so
                        ' both must list the categories in the same order.
                        catCodes = Regex.Split(CType(comboEntry.Value, String), ",")
                        Dim ptr1 As Integer
                        Dim catAName As String
                        Dim catNo As Integer
                        ptr1 = 0
                        catIndx = 0
                        Do Until catIndx > 9
                            If cathdr1(catIndx, 0) <> "" Then

                                catAName = cathdr1(catIndx, 0)
                                ' The category number is the header name's trailing digit, or its
                                ' trailing two digits when the name is 15 characters or longer.
                                If catAName.Length < 15 Then
                                    catNo = Val(catAName.Substring(catAName.Length - 1, 1))  'cat1
                                Else
                                    catNo = Val(catAName.Substring(catAName.Length - 2, 2))  'cat10
                                End If
                                ' Each category code lands in column 17 + 2 × catNo, e.g. column
                                ' 19 for category 1 and column 37 for category 10.
                                row(readItm + catNo + (catNo * 1)) = catCodes(ptr1)
                                ' Builds a DataTable.Select expression: for item 501 with codes 11
                                ' and 21 in categories 1 and 3 it reads "MME_ITEM_CODE = 501 AND
                                ' MME_CAT1=11 AND MME_CAT3=21".
                                sqlFilter = sqlFilter & " AND MME_CAT" & catNo & "=" & catCodes(ptr1)
                                ptr1 = ptr1 + 1
                            End If


                            catIndx = catIndx + 1
                        Loop
                        Dim dr As DataRow()
                        Dim discType As String
                        ' Without the existence check dtExist has no columns, and every combination is new.
                        dr = If(checkForExistence, dtExist.Select(sqlFilter), New DataRow() {})

                        ' A saved match copies its stored values into the row and marks it
                        ' existing (IsNewRow 0). Without a match only IsNewRow 1 is set, and the
                        ' other fields keep the table's defaults.
                        If dr.Length > 0 Then
                            Dim rw As DataRow
                            rw = dr(0)

                            row("IsNewRow") = 0
                            row("Rack") = rw("MME_RACK")
                            row("Shelf") = rw("MME_SHELF")
                            row("Box") = rw("MME_BOX")
                            row("Reorder Min Qty") = rw("MME_MIN_QTY")
                            row("Reorder Max Qty") = rw("MME_MAX_QTY")
                            row("Reorder Min Days") = rw("MME_MIN_DAYS")
                            row("Reorder Max Days") = rw("MME_MAX_DAYS")
                            row("Reorder Min Value") = rw("MME_MIN_VALUE")
                            row("Reorder Max Value") = rw("MME_MAX_VALUE")
                            row("Image Path") = rw("MME_IMAGE_PATH")
                            row("HSN code") = rw("mme_hsn_code")
                            row("GST Code") = 0
                            ' Numeric flags are shown as Yes/No; the query already turns NULL into
                            ' 0.
                            row("Applies Online") = IIf(rw("mme_applies_online") <> 0, "Yes", "No")
                            row("Active Status") = IIf(rw("mme_active_status") <> 0, "Yes", "No")

                            ' NULL, empty or "0" becomes blank, 1 becomes Perc and 2 becomes
                            ' Amount, compared as numbers. Any other stored value is kept as it
                            ' is.
                            discType = IIf(IsDBNull(rw("MME_DISC_TYPE")), "", rw("MME_DISC_TYPE"))
                            If discType = "" Or discType = "0" Then
                                discType = ""
                            ElseIf discType = 1 Then
                                discType = "Perc"
                            ElseIf discType = 2 Then
                                discType = "Amount"
                            End If
                            row("Disc Type") = discType
                            row("Disc Value") = rw("MME_DISC_VALUE")
                            row("Ean code") = rw("MME_EANCODE")

                        Else
                            row("IsNewRow") = 1
                        End If

                        ' New and existing rows both start as unedited.
                        row("Edited") = 0

                        ' A row that Add rejects is skipped without a message, and the loop
                        ' carries on.
                        Try
                            DtMatrix.Rows.Add(row)
                        Catch ex As Exception

                        End Try
                    Next
                End If
                ' The windows close also when no combination was produced.
                ModWndw.Close()
                ModWndw.Dispose()
                ' The second window is closed along with the picker once rows are loaded.
                SubModWndw.Close()
                SubModWndw.Dispose()
            Else
                ' Any button other than Ok only closes the picker, leaving DtMatrix unchanged.
                ModWndw.Close()
                ModWndw.Dispose()
            End If


        Catch ex As Exception
            ' The error is shown and also written to the error log before the picker closes.
            MsgBox("Loading Failed : " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Matrix Extesion")
            WriteErrorLog(ex.Message, True, "frmMatrixExtension", "Loading Combinations", False, "")
            ' Ok and Cancel may be hidden by now, so the picker closes.
            ModWndw.Close()
            ModWndw.Dispose()

        Finally
            ' Restores the cursor on every path, including the early Exit Sub returns inside the
            ' Try.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Row 0 starts with the first active type's name and code, and the code column is hidden. Row
    ''' 0 is hidden when exactly one type is active, so the user starts at the item row. The grid
    ''' and the top panel are sized to fit the visible rows.
    ''' </summary>
    Private Sub GrdHead_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles GrdHead.InitializeLayout

        FormatGridLayout(GrdHead, False, False, False, True, False, False, False, True, False, False)
        With GrdHead
            ' The value written here is replaced just below by the type name whenever the type
            ' query returns rows.
            .Rows(0).Cells(1).SetValue(Con.GetValueFromTbl("select MTM_TYPE_code from med_type_master where mtm_type_active ='Y'", True, Nothing, 30), False)
            Dim dt As DataTable = Con.GetDataTable("select MTM_TYPE_NAME,MTM_TYPE_CODE from  med_type_master where mtm_type_active ='Y'", Nothing)
            If dt.Rows.Count > 0 Then
                .Rows(0).Cells(1).Value = dt.Rows(0)(0)
                .Rows(0).Cells(2).Value = dt.Rows(0)(1)
            End If
            If Con.GetValueFromTbl("select count(*) from med_type_master where mtm_type_active ='Y'", True, Nothing, 30) = 1 Then
                .Rows(0).Hidden = True
            End If
            .DisplayLayout.Bands(0).Columns(0).CellActivation = Activation.NoEdit
            .DisplayLayout.Bands(0).Columns(0).TabStop = False
            .DisplayLayout.Bands(0).Columns(1).CellActivation = Activation.NoEdit
            .DisplayLayout.Bands(0).Columns(2).Hidden = True

            ' Height is one row's height times the visible rows plus 2 pixels: with 20-pixel rows
            ' that gives 42 when row 0 shows and 22 when it is hidden.
            .Height = GrdHead.Rows(0).Height * GrdHead.Rows.VisibleRowCount + 2
        End With
        PanTop.Height = GrdHead.Height


    End Sub

    ''' <summary>
    ''' Runs on both mouse clicks and cell activation, and enters edit mode when the active cell is
    ''' in the column keyed "0".
    ''' </summary>
    Private Sub GrdHead_AfterCellActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrdHead.MouseClick, GrdHead.AfterCellActivate
        Dim sndr As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim clickedCell As Infragistics.Win.UltraWinGrid.UltraGridCell

        sndr = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
        clickedCell = sndr.ActiveCell

        If sndr Is Nothing Or clickedCell Is Nothing Then Exit Sub

        With sndr
            If .Rows.Count > 0 AndAlso (sndr.ActiveCell IsNot Nothing And sndr.ActiveCell.Column.Key = "0") Then
                sndr.PerformAction(UltraGridAction.EnterEditMode)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Enter on row 0 picks a type and Enter on row 1 picks an item. Each opens a borderless modal
    ''' grid in ModWndw, and the code continues after that grid closes.
    ''' </summary>
    Private Sub GrdHead_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GrdHead.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub


        If GrdHead.ActiveRow.Index = 0 Then
            ' A chosen item (non-zero code) is cleared only after confirmation; No keeps
            ' everything and returns focus.
            If GrdHead.Rows(1).Cells(2).Value <> 0 Then
                If System.Windows.Forms.DialogResult.Yes <> MessageBox.Show("Do you wish to clear and select new item? ", "Matrix Extension", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    e.Handled = True
                    GrdHead.Focus()

                    Exit Sub
                End If
            End If
            ' Clears the item name and code, the mode and the title, and rebuilds the column
            ' headers, resetting the form before a new type is chosen.
            GrdHead.Rows(1).Cells(1).SetValue("", False)
            GrdHead.Rows(1).Cells(2).SetValue(0, False)

            If mode <> "" Then mode = ""
            Me.Text = "Matrix Extension"
            columnHeader()

            sql = "Select MTM_TYPE_NAME as Description,MTM_TYPE_CODE as Code FROM MED_TYPE_MASTER WHERE MTM_TYPE_ACTIVE='Y'"
            Dim grd As UltraGrid
            grd = New UltraGrid
            grd.Name = "GrdVw"
            Dim dtTypes As DataTable
            dtTypes = Con.GetDataTable(sql, Nothing)
            grd.DataSource = dtTypes

            ' With no active types the method stops before any window is created.
            If dtTypes.Rows.Count = 0 Then
                MsgBox("No records found", MsgBoxStyle.Exclamation, "Matrix extension")
                Exit Sub
            End If
            grd.Dock = DockStyle.Fill
            FormatGridLayout(grd, True, True, True, True, True, False, False, True, True, False)

            ModWndw = New Form
            ModWndw.Owner = Me
            ModWndw.StartPosition = FormStartPosition.Manual

            ModWndw.ControlBox = False
            ' The picker is 40% of the form's size and is placed from the form's width and height
            ' alone, not its position. For a 1000×700 form it is 400×280 at (590, 413).
            ModWndw.Size = New Size(Me.Width * 40 / 100, Me.Height * 40 / 100)
            ModWndw.Location = New Point(Me.Width - (Me.Width * 41 / 100), Me.Height - (Me.Height * 41 / 100))
            ModWndw.Text = "Matrix Extension - Select Department"
            ModWndw.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            ModWndw.ShowInTaskbar = False

            ' The picker's starting location is stored in pt before the Move handler is attached.
            pt = ModWndw.Location
            AddHandler ModWndw.Move, AddressOf subwndw_move
            ModWndw.Controls.Add(grd)
            AddHandler grd.KeyDown, AddressOf modwnd_keydown
            AddHandler grd.KeyPress, AddressOf Grd_keypress
            ' ShowDialog blocks until the picker closes; the key handlers attached above act on
            ' the selection.
            ModWndw.ShowDialog()

            ' After the picker closes, a filled type name moves focus to the item cell of row 1.
            If GrdHead.Rows(0).Cells(1).Value.ToString <> "" Then
                GrdHead.ActiveRow = GrdHead.Rows(1)
                GrdHead.ActiveCell = GrdHead.Rows(1).Cells(1)
                GrdHead.ActiveCell.Selected = True
                GrdHead.Select()
                GrdHead.Focus()
            Else
                GrdHead.Focus()
            End If


        ElseIf GrdHead.ActiveRow.Index = 1 Then

            ' Confirmation is asked only when GrdMatrix holds more than one row.
            If GrdMatrix.Rows.Count > 1 Then
                If System.Windows.Forms.DialogResult.Yes <> MessageBox.Show("Do you wish to clear and select new item? ", "Matrix Extension", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    e.Handled = True
                    GrdHead.Focus()

                    Exit Sub
                End If
            End If

            If mode <> "" Then mode = ""

            Me.Text = "Matrix Extension"
            columnHeader()

            ' Lists items of product type 4 that belong to the type whose code is in row 0, cell
            ' 2, with stock shown as total plus temporary stock.
            sql = "select MIH_ITEM_CODE as Code,MIH_ITEM_NAME as [Item Name]," & _
                       "MIH_ITEM_TOT_STOCK+ mih_item_temp_stock as Stock,mih_eancode as Eancode," & _
                       "mih_item_alias as Alias,mih_pur_price as [Pur.Price],mih_mrp as [Sell.Price]," & _
                       "mih_max_rate as MRP from med_item_hdr with (nolock) where mih_prodtype=4 AND " & _
                       "MIH_MITEM_TYPE= " & GrdHead.Rows(0).Cells(2).Value & ""

            Dim grd As New UltraGrid
            grd.Name = "GrdVw"
            Dim DTItem As DataTable
            DTItem = Con.GetDataTable(sql, Nothing)
            grd.DataSource = DTItem

            If DTItem.Rows.Count = 0 Then
                MsgBox("No records found", MsgBoxStyle.Exclamation, "Matrix extension")
                Exit Sub
            End If
            grd.Dock = DockStyle.Fill
            FormatGridLayout(grd, True, True, True, True, True, False, False, True, True, False)

            ModWndw = New Form
            ModWndw.Owner = Me
            ModWndw.StartPosition = FormStartPosition.Manual

            ModWndw.ControlBox = False
            ' Same placement rule as the type picker at 60% size: a 1000×700 form gives 600×420 at
            ' (390, 273).
            ModWndw.Size = New Size(Me.Width * 60 / 100, Me.Height * 60 / 100)
            ModWndw.Location = New Point(Me.Width - (Me.Width * 61 / 100), Me.Height - (Me.Height * 61 / 100))
            ModWndw.Text = "Matrix Extension - New"
            ModWndw.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            ModWndw.ShowInTaskbar = False
            ' Only this picker gets subwndw_load on Load; the type picker does not.
            AddHandler ModWndw.Load, AddressOf subwndw_load
            pt = ModWndw.Location
            AddHandler ModWndw.Move, AddressOf subwndw_move
            ModWndw.Controls.Add(grd)

            AddHandler grd.KeyDown, AddressOf modwnd_keydown
            AddHandler grd.KeyPress, AddressOf Grd_keypress



            ModWndw.ShowDialog()

            ' When the matrix grid has rows and the first one has a code, focus goes to the third
            ' cell of that row; otherwise it returns to the header grid.
            If GrdMatrix.Rows.Count > 0 Then
                If GrdMatrix.Rows(0).Cells("Code").Value.ToString <> "" Then
                    GrdMatrix.ActiveRow = GrdMatrix.Rows(0)
                    GrdMatrix.ActiveCell = GrdMatrix.Rows(0).Cells(2)
                    GrdMatrix.ActiveCell.Selected = True
                    GrdMatrix.Select()
                    GrdMatrix.Focus()
                Else
                    GrdHead.Focus()
                End If
            Else
                GrdHead.Focus()
            End If
        End If
    End Sub

End Class
