' Shows two borderless modal pop-ups owned by the main form, each built in code and shared through
' the ModWndw field. The edit handler lists every item that already has matrix-extension rows,
' waits for that window to close, then sets focus by what GrdMatrix holds. LoadNewCombinations
' reads the type and item codes from the header grid and keeps only the enabled categories of that
' type with matrix detail rows for the item. It records them in cathdr1 and TotCatCount and shows
' them in a grid with Ok and Cancel buttons.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    Private Sub btnedit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnedit.Click

        ' Set before anything else because LoadNewCombinations returns at once while mode is
        ' "view".
        mode = "edit"
        columnHeader()
        GrdHead.Rows(1).Cells(1).Tag = ""
        sql = "Select Distinct mme_item_code as Code,mih_item_name as [Item Name] from med_matrix_extn with (nolock) " & _
            "inner join med_item_hdr with (nolock) on mme_item_code=mih_item_code " & _
            "order by 2"
        Dim dt As DataTable
        Dim GrdVw As New Infragistics.Win.UltraWinGrid.UltraGrid
        GrdVw.Name = "GrdVw"
        dt = Con.GetDataTable(sql, Nothing)
        GrdVw.DataSource = dt
        ' The empty check runs before any window is built, so with no items only the message shows
        ' and focus is not moved.
        If dt.Rows.Count = 0 Then
            MsgBox("No records found" & Space(20), MsgBoxStyle.Exclamation, "Matrix extension")
            Exit Sub
        End If
        GrdVw.Dock = DockStyle.Fill
        FormatGridLayout(GrdVw, True, True, True, True, True, False, False, True, True, False)
        ModWndw = New Form
        ModWndw.Owner = Me
        ModWndw.StartPosition = FormStartPosition.Manual
        ModWndw.ControlBox = False
        ' The window is 60% of the owner's size, and with a Manual start position it is placed by
        ' the owner's size alone: a 1000-wide owner gives a 600-wide window at x = 1000 - 610 =
        ' 390.
        ModWndw.Size = New Size(CInt(Me.Width * 60 / 100), CInt(Me.Height * 60 / 100))
        ModWndw.Location = New Point(CInt(Me.Width - (Me.Width * 61 / 100)), CInt(Me.Height - (Me.Height * 61 / 100)))
        ModWndw.Text = "Matrix Extension - Edit"
        ModWndw.FormBorderStyle = FormBorderStyle.None
        ModWndw.ShowInTaskbar = False
        ' The starting location is stored in pt before the Move handler is attached.
        pt = ModWndw.Location
        AddHandler ModWndw.Move, AddressOf subwndw_move
        AddHandler ModWndw.Load, AddressOf subwndw_load
        ModWndw.Controls.Add(GrdVw)
        AddHandler GrdVw.KeyDown, AddressOf modwnd_keydown
        AddHandler GrdVw.KeyPress, AddressOf Grd_keypress
        ' ShowDialog blocks until the window closes, so the checks below see whatever GrdMatrix
        ' holds by then.
        ModWndw.ShowDialog()
        If GrdMatrix.Rows.Count > 0 Then
            ' A first row with an empty Code counts as nothing loaded, and focus goes back to the
            ' header grid.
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
    End Sub

    Public Sub LoadNewCombinations()
        Dim ds As UltraDataSource = New UltraDataSource()
        Dim lblLoading As UltraLabel
        Dim pan1 As UltraPanel
        Dim itmname As String


        ' In view mode no window is shown.
        If mode = "view" Then Exit Sub


        Dim CatD As DataTable
        If mode <> "view" Then


            ' The type code is read from header row 0 and the item code from row 1, both in cell
            ' 2.
            Dim mty As Integer = CInt(GrdHead.Rows(0).Cells(2).Value)
            Dim itm As Integer = CInt(GrdHead.Rows(1).Cells(2).Value)
            ' Either code being zero stops here, before the grid or window is created.
            If itm = 0 Or mty = 0 Then Exit Sub
            ds.Band.Columns.Add("Category Name", GetType(String))
            ds.Band.Columns.Add("Select", GetType(String))
            ds.Band.Columns.Add("CatAName", GetType(String))
            itmname = Con.GetValueFromTbl("Select mih_item_name from med_item_hdr with (nolock) where mih_item_code=" & itm, True, Nothing, 30)

            CatD = Con.GetDataTable("Select MCH_CAT_ANAME,MCH_CAT_DISPLAY_NAME " & _
                                    "from med_category_hdr with (nolock)where mch_type_Code = " & mty & " and " & _
                                    "mch_cat_enabled='Y' order by mch_cat_sequence ", Nothing)


            ' Room for 11 categories, with the internal name in column 0 and the display name in
            ' column 1. TotCatCount is both the next free index and the final count.
            ReDim cathdr1(10, 1)
            TotCatCount = 0
            For Each catRow In CatD.Rows
                ' One count query runs per category, with apostrophes doubled in the name. A
                ' category is kept only if it has at least one matrix detail row for this item.
                If Con.GetValueFromTbl("Select count(*) from med_category_dtl_matrix with (nolock) where mcdm_cat_aname = '" & Replace(catRow(0).ToString(), "'", "''") & "' and mcdm_item_code = " & itm, True, Nothing, 30) > 0 Then

                    cathdr1(TotCatCount, 0) = catRow(0)
                    cathdr1(TotCatCount, 1) = catRow(1)
                    TotCatCount = TotCatCount + 1
                    ' Values follow the column order above: display name, an empty Select value,
                    ' then the internal name.
                    ds.Rows.Add(True, New Object() {catRow(1), "", catRow(0)})
                End If
            Next

        End If
        ReDim CatCom(19)
        Dim GrdVw As New UltraGrid
        GrdVw.Name = "GrdVw"

        GrdVw.DataSource = ds
        GrdVw.Dock = DockStyle.Top
        FormatGridLayout(GrdVw, False, False, True, True, True, False, False, True, True, False)
        GrdVw.DisplayLayout.Scrollbars = Scrollbars.None
        ' The grid is sized to fit its rows with no scrollbars: 3 categories and a 20-pixel header
        ' give 69 + 40 - 5 = 104.
        GrdVw.Height = TotCatCount * 23 + GrdVw.DisplayLayout.Bands(0).Header.Height * 2 - 5

        ModWndw = New Form
        ModWndw.Owner = Me
        ModWndw.StartPosition = FormStartPosition.CenterParent
        ModWndw.ControlBox = False
        ' The window uses the same base plus 90 for the buttons, so the 3-category case gives 199.
        ModWndw.Size = New Size(500, TotCatCount * 23 + GrdVw.DisplayLayout.Bands(0).Header.Height * 2 + 90)
        ModWndw.Text = "Matrix Extension : New Combinations "
        ModWndw.FormBorderStyle = FormBorderStyle.None
        ' KeyPreview lets the form see key presses before the grid or buttons do.
        ModWndw.KeyPreview = True
        ModWndw.TopLevel = True
        ModWndw.ShowInTaskbar = False
        pan1 = New Infragistics.Win.Misc.UltraPanel
        pan1.Dock = DockStyle.Fill
        pan1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        pan1.Name = "pan1"
        pan1.Appearance.BackColor = Color.WhiteSmoke

        lblLoading = New Infragistics.Win.Misc.UltraLabel
        lblLoading.Name = "lblmsg"
        ' The hidden message shares the row used by the buttons: 3 categories put it at y = 3 * 24
        ' + 61 = 133.
        lblLoading.Location = New Point(150, TotCatCount * 24 + 61)
        lblLoading.AutoSize = True
        lblLoading.Appearance.TextHAlign = HAlign.Center
        lblLoading.Font = New Font("Verdana", 10, FontStyle.Bold)
        lblLoading.Text = "Loading may take several minutes..." & vbNewLine & "Please wait"
        lblLoading.Visible = False

        Dim btnOk, btncancel As UltraButton
        btnOk = New UltraButton
        btnOk.Name = "btnOk"

        btnOk.Text = "&Ok"
        btnOk.UseFlatMode = DefaultableBoolean.True
        btnOk.Location = New Point(160, (TotCatCount * 24) + 61)
        btnOk.Size = New Size(90, 30)
        btnOk.Font = New Font("Verdana", 10, FontStyle.Bold)
        btncancel = New UltraButton
        btncancel.Name = "btncancel"
        btncancel.Text = "Can&cel"
        btncancel.UseFlatMode = DefaultableBoolean.True
        btncancel.Location = New Point(260, TotCatCount * 24 + 61)
        btncancel.Size = New Size(90, 30)
        btncancel.Font = New Font("Verdana", 10, FontStyle.Bold)
        pan1.ClientArea.Controls.Add(GrdVw)
        pan1.ClientArea.Controls.Add(btnOk)
        pan1.ClientArea.Controls.Add(btncancel)
        pan1.ClientArea.Controls.Add(lblLoading)
        ModWndw.Controls.Add(pan1)
        ' Ok and Cancel both go to btn_Click.
        AddHandler btnOk.Click, AddressOf btn_Click
        AddHandler btncancel.Click, AddressOf btn_Click
        AddHandler GrdVw.KeyDown, AddressOf modwnd_keydown
        AddHandler ModWndw.Load, AddressOf subwndw_load
        ModWndw.ShowDialog()
    End Sub

End Class
