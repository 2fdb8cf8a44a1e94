' Loads a bulk-update grid the first time the form is activated, and saves the grid's layout when
' the form closes. Activation reads the master's name and table from Custom_Master, calls
' QueryBuilder, fills dtDtl and the copy dtdup from SelQry, and calls LoadData. It then applies
' stored column widths, visibility and order through loadlayoutui. Closing writes the grid layout
' to XML through Save_layout and stores it in med_grid_layout under MStPk. A key-press filter and
' a phone-number regex check round it out.
Imports System.IO

Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    Private WithEvents ModWndw As Windows.Forms.Form
    Public Function IsValidMobileNumber(ByVal strPhoneNumber As String) As Boolean
        ' Accepts three digits, optionally in parentheses, then three digits, then 2 to 9 digits,
        ' each group optionally separated by '-', '.' or a space. For example, "12345678" splits
        ' as 123/456/78 and matches, but "123456" fails because the last group needs at least two
        ' digits.
        Dim mobilePattern As String = "^\(?([0-9]{3})\)?[-. ]?([0-9]{3})[-. ]?([0-9]{2,9})$"

        ' Nothing is rejected here because Regex.IsMatch throws on a null input.
        If strPhoneNumber Is Nothing Then
            Return False
        Else
            Return System.Text.RegularExpressions.Regex.IsMatch(strPhoneNumber, mobilePattern)
        End If

    End Function
    Private Sub frmUpdate_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' An activation before formloaded is True returns without touching loadStarted, so a later
        ' activation can still run the load.
        If formloaded = False Then
            Exit Sub
        End If
        ' A Static local in an instance method keeps its value per form instance, so the load
        ' block below runs once even though Activated fires every time the form regains focus.
        Static loadStarted As Boolean
        If loadStarted = False Then
            loadStarted = True
            ProgBar.Visible = False
            If VertID = 44 And MStPk = 1 And ProdName = "RPOS7" Then
                frmAP.ShowDialog()
            End If
            Try
                ' The audit temp table is created and filled only when this lookup returns
                ' Nothing, so a session that already has #med_audit_user does not try to create it
                ' again.
                Dim tempTableId = Con.GetValueFromTbl("select OBJECT_ID('tempdb..#med_audit_user')", False, Nothing, 30)
                If tempTableId Is Nothing Then
                    username = Con.GetValueFromTbl("Select REM_EMP_USERID from Rsm_Employee_Master where REM_EMP_ID = " & EmpID, False, Nothing, 30)
                    Con.ExecuteQry("create table #med_audit_user (mau_user_name varchar(30),mau_machine_name varchar(50),mau_id bigint)", False, Nothing, 30000)
                    ' Single quotes in the user name are doubled so they stay inside the SQL
                    ' string literal.
                    Con.ExecuteQry("insert into #med_audit_user (mau_user_name,mau_machine_name,mau_id) values ('" & Replace(username, "'", "''") & "','" & My.Computer.Name & "',0)", True, Nothing, 30000)
                End If

            Catch ex As Exception
                ' If the audit setup fails, the error is shown and logged, and then End stops the
                ' whole application, not just this form.
                loadStarted = True
                EnableDisableControls()
                btnexit.Enabled = True
                lblloadmsg.Visible = False
                UltraPanel1.Visible = True
                MsgBox("Aruguments Wrong" & Space(50) + vbNewLine + ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
                WriteErrorLog(ex.Message, True, "frmUpdate", "frmUpdate_Activated", False, "")
                End
            End Try
            Try
                ' Only the first matching row is read. If there is none, MstName, MstTblName and
                ' MstMainCol keep their earlier values.
                Dim dtObj As DataTable = Con.GetDataTable("select Mst_Name,Mst_TableName,Mst_MainCol from Custom_Master with (nolock) where Mst_Pk=" & MStPk, TransactionObj)
                If dtObj.Rows.Count > 0 Then
                    MstName = dtObj.Rows(0)("Mst_Name")
                    Me.Text = MstName
                    MstTblName = dtObj.Rows(0)("Mst_TableName")
                    MstMainCol = dtObj.Rows(0)("Mst_MainCol")
                End If
                ' SelQry is tested right after this call, and a blank SelQry is reported as
                ' missing attributes.
                QueryBuilder()
                If ProdName = "RPOS7" And VertID = 1 Then
                    PharMaCat = Con.GetDataTable("select MCD_CAT_CODE,MCD_CAT_NAME from med_category_dtl where mcd_cat_name in('3-Others','1-Scheduled','2-Non-Scheduled') and mcd_cat_aname='MIH_CATEGORY_4'", TransactionObj)
                    ' Maps each of the three category names to its code. A name missing from the
                    ' result leaves its variable unchanged.
                    For i As Integer = 0 To PharMaCat.Rows.Count - 1
                        If PharMaCat.Rows(i)("MCD_CAT_NAME") = "1-Scheduled" Then
                            scheduledcat = PharMaCat.Rows(i)("MCD_CAT_CODE")
                        ElseIf PharMaCat.Rows(i)("MCD_CAT_NAME") = "2-Non-Scheduled" Then
                            nonsceduledcat = PharMaCat.Rows(i)("MCD_CAT_CODE")
                        ElseIf PharMaCat.Rows(i)("MCD_CAT_NAME") = "3-Others" Then
                            otherscat = PharMaCat.Rows(i)("MCD_CAT_CODE")
                        End If
                    Next
                End If

                If Trim(SelQry) <> "" Then
                    dtDtl = Con.GetDataTable(SelQry, TransactionObj)
                    ' DataTable.Copy gives dtdup its own rows, so later edits to dtDtl do not
                    ' change this snapshot.
                    dtdup = dtDtl.Copy
                Else
                    loadStarted = True
                    EnableDisableControls()
                    btnexit.Enabled = True
                    MsgBox("Attributes not found" & Space(50), MsgBoxStyle.Critical, "MELLANIA Bulk Update")
                    Exit Sub
                End If
                If dtDtl.Rows.Count > 0 Then
                    LoadData()
                    lblloadmsg.Visible = False
                    UltraPanel1.Visible = True
                    ' Resize is called directly so the panel that has just become visible is laid
                    ' out before the user sees it.
                    frmUpdate_Resize(sender, e)
                Else
                    loadStarted = True
                    EnableDisableControls()
                    btnexit.Enabled = True
                    lblloadmsg.Visible = False
                    UltraPanel1.Visible = True
                    MsgBox("No records found" & Space(50), MsgBoxStyle.Information, "MELLANIA Bulk Update")
                    Exit Sub
                End If
                cmbenter.Items.Add(0, "Below Cell")
                cmbenter.Items.Add(1, "Next Cell")
                cmbenter.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
                ' Index 0, "Below Cell", is the default selection.
                cmbenter.SelectedIndex = 0
                'Get the first editable cell in the grid
                If grdData.Rows.Count > 0 Then  ' check your grid have rows or not
                    ' Columns are scanned by index, not by visible position. The first AllowEdit
                    ' column in row 0 is activated and put into edit mode, and the loop then
                    ' stops.
                    For l = 0 To grdData.DisplayLayout.Bands(0).Columns.Count - 1
                        If grdData.DisplayLayout.Bands(0).Columns(l).CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit Then
                            'select the first editable cell
                            grdData.ActiveCell = grdData.Rows(0).Cells(l)
                            grdData.ActiveCell.Activate()
                            grdData.ActiveCell.Selected = True
                            'this is same as pressing F2
                            grdData.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)

                            Exit For
                        End If

                    Next
                End If
                grdData.Focus()
            Catch ex As Exception
                ' As in the audit setup, any load failure is shown and logged, and the application
                ' then ends.
                loadStarted = True
                EnableDisableControls()
                btnexit.Enabled = True
                lblloadmsg.Visible = False
                UltraPanel1.Visible = True
                MsgBox(ex.Message & Space(30), MsgBoxStyle.Critical, "MELLANIA Bulk Update")
                WriteErrorLog(ex.Message, True, "frmUpdate", "frmUpdate_Activated", False, "")
                End
            End Try
            ' Runs after LoadData so the grid columns already exist when stored widths and
            ' positions are applied.
            loadlayoutui()
            ' Once loading is done, the form no longer stays above other windows.
            If TopMost Then TopMost = False
        End If

    End Sub
    Sub loadlayoutui()
        ' Rows are applied in cmbul_order and read by ordinal: 5 is the column key, 3 the width, 2
        ' the hidden flag and 4 the visible position. For example, a row with " Qty ", 80, 1 and 2
        ' trims to Qty, sets width 80, hides the column and moves it to position 2.
        Dim layuitable As DataTable = Con.GetDataTable("select * from custom_master_bulk_update_layout where cmbul_mst_fk=" & MStPk & "   order by cmbul_order", Nothing)
        Try
            For l = 0 To layuitable.Rows().Count - 1
                Dim fn As String = LTrim(RTrim(layuitable.Rows()(l)(5)))
                ' Stored keys that no longer match a grid column are skipped.
                If grdData.DisplayLayout.Bands(0).Columns().Exists(fn) Then
                    grdData.DisplayLayout.Bands(0).Columns(fn).Width = CInt(layuitable.Rows()(l)(3))
                    ' Hidden-flag values other than 1 or 0 leave the column's visibility as it is.
                    If layuitable.Rows()(l)(2) = 1 Then
                        grdData.DisplayLayout.Bands(0).Columns(fn).Hidden = True
                    ElseIf layuitable.Rows()(l)(2) = 0 Then
                        grdData.DisplayLayout.Bands(0).Columns(fn).Hidden = False
                    End If
                    grdData.DisplayLayout.Bands(0).Columns(fn).Header.VisiblePosition = CInt(layuitable.Rows()(l)(4))
                End If
            Next l
        Catch ex As Exception
            MsgBox("Layout Setting failed " & vbNewLine & ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "LoadLayout", False, "")
        End Try

    End Sub
    Private Sub frmUpdate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ProdName = "RPOS7" Then
            Try
                ' Filters are cleared before saving so the stored layout carries no active column
                ' filters.
                If grdData.Rows.Count > 0 Then
                    grdData.Rows.ColumnFilters.ClearAllFilters()
                    Save_layout()
                End If

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
                WriteErrorLog(ex.Message, True, "frmUpdate", "frmUpdate_FormClosing", False, "")
            End Try
        End If

    End Sub
    Sub Save_layout()
        Try

            If grdData.Rows.Count > 0 Then
                ' CodeBase is a URI, so the directory comes back as "file:\..." ("file:/..." on Mono)
                ' and the prefix is stripped to get a plain path.
                Dim folderName As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
                folderName = folderName.Replace("file:\", "").Replace("file:", "")
                Dim filename As String
                ' Now.Ticks makes the temporary file name different on each call, so a leftover
                ' file from an earlier save is not reused.
                filename = "Layout" & Now.Ticks
                grdData.DisplayLayout.SaveAsXml(folderName & "\" & filename, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                Dim layoutvalue As String
                If System.IO.File.Exists(folderName & "\" & filename) Then

                    Dim sr As New StreamReader(folderName & "\" & filename)
                    layoutvalue = sr.ReadToEnd()
                    sr.Close()
                    ' The temporary XML file is removed once its contents are read.
                    System.IO.File.Delete(folderName & "\" & filename)
                    Dim sSql As String
                    ' Keeps one layout row per MStPk: the row is updated if it exists and inserted
                    ' otherwise.
                    If Con.GetValueFromTbl("Select count(*) from med_grid_layout where mgl_mst_pk=" & MStPk, False, Nothing, 30) > 0 Then
                        sSql = "update med_grid_layout set mgl_value ='" & Replace(layoutvalue, "'", "''") & "' where mgl_mst_pk=" & MStPk & " "
                    Else
                        sSql = "insert into med_grid_layout(mgl_mst_pk,mgl_value) values(" & MStPk & ",'" & Replace(layoutvalue, "'", "''") & "')"
                    End If
                    Con.ExecuteQry(sSql, True, Nothing, 30000)
                End If
            End If

        Catch ex As Exception
            MsgBox("Layout save failed" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Margin Settings")
            WriteErrorLog(ex.Message, True, "frmUpdate", "Save_Layout", False, "")
        End Try

    End Sub
    Private Sub frmUpdate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try

            ' Blocks typing of the double quote (34), single quote (39) and pipe (124). The form
            ' sees key presses from its child controls only when KeyPreview is on.
            If e.KeyChar = Chr(34) Or e.KeyChar = Chr(39) Or e.KeyChar = Chr(124) Then
                e.KeyChar = ""
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
        End Try

    End Sub

End Class
