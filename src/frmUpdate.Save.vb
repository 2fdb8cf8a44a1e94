' Saves bulk edits made in the grid and the grid's own column layout. btnUpdate_Click collects the
' rows marked as changed and writes each row's bulk-updatable cells with a parameterised UPDATE,
' all inside one transaction held in TransactionObj. For customer and distributor tables it then
' passes each saved row to Call_AccDLL_Led, which rereads that row through the same transaction
' and hands it to AccountsDLL.ModifyLedger. A failed ledger call throws, which rolls back both the
' database transaction and the accounts transaction. saveui_Click and resetui_Click store or
' delete the column widths, order and visibility under MStPk, and QryParamValue converts each cell
' value according to its type in hshDtype.
Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads one customer or distributor row by code and sends it to AccountsDLL.ModifyLedger as an
    ''' "Edit". It returns True only when the component answers "OK" in any letter case. On any
    ''' other answer, or on an exception, it returns False and leaves the message in
    ''' Trac_ledger_modification_error for the caller to throw. Its queries run on TransactionObj,
    ''' so it must be called after the row's UPDATE and inside the caller's open transaction.
    ''' </summary>
    Public Function Call_AccDLL_Led(ByVal led_code As Integer) As Boolean
        Try

            Dim compid As Integer
            Dim diviid As Integer
            Dim led_name As String = ""
            Dim cust_addr1 As String = ""
            Dim cust_addr2 As String = ""
            Dim cust_addr3 As String = ""
            Dim place As String = ""
            Dim pincode As String = ""
            Dim phone As String = ""
            Dim credit_limit As Double
            Dim credit_days As Integer
            Dim gst_no As String = ""
            Dim cst_no As String = ""
            Dim tin_no As String = ""
            Dim credit_bal As Double
            Dim area_code As String = ""
            Dim stat As String = ""
            Dim sman_code As Integer
            Dim ip_number As String = ""
            Dim led_type_code As Integer
            Dim email As String = ""
            Dim group_code As String = ""
            Dim Is_Tax As Integer = 0
            Dim dt_get_details As New DataTable
            Dim ledmastercode As String = ""
            Dim rev_code_erp As String = ""
            Dim dist_type_code As String = ""
            Dim gstin As String = ""
            Dim pan_no As String = ""
            Dim aadhar_no As String = ""
            Dim GST_REGISTER_TYPE As Integer
            Dim Location_Type As String = ""
            Dim EXEMPTED_TYPE As String = ""
            Dim Gst_state_code As Integer
            Dim cust_id As String = ""
            Dim accdll_returnval As String = ""
            ' If MstTblName names neither master table, every local stays at its default, and
            ' those defaults are what reach ModifyLedger.
            If MstTblName.ToUpper = "MED_CUSTOMER_MAST" Then
                If ProdName = "RPOS7" Then
                    ' ISNULL gives each column a non-null default, so the direct Item conversions
                    ' below do not meet DBNull for these columns. If ProdName is neither RPOS7 nor
                    ' RPOS6, the table stays empty and the row-reading block is skipped.
                    dt_get_details = Con.GetDataTable("SELECT ISNULL(MCM_COMPID,0) MCM_COMPID,ISNULL(MCM_DIVIID,0) MCM_DIVIID,ISNULL(MCM_CUST_NAME,'') MCM_CUST_NAME,ISNULL(MCM_CUST_ADDR1 ,'')MCM_CUST_ADDR1,ISNULL(MCM_CUST_ADDR2,'') MCM_CUST_ADDR2,ISNULL(MCM_CUST_ADDR3,'') MCM_CUST_ADDR3,ISNULL(MCM_PLACE,'') MCM_PLACE,ISNULL(MCM_CUST_PIN,'') MCM_CUST_PIN,ISNULL(MCM_CUST_TEL,'') MCM_CUST_TEL,ISNULL(MCM_CUST_CREDIT_LIMIT,0) MCM_CUST_CREDIT_LIMIT,ISNULL(MCM_CREDIT_DAYS,0) MCM_CREDIT_DAYS, ISNULL(MCM_GST,'') MCM_GST, ISNULL(MCM_VATTIN ,'')MCM_VATTIN, ISNULL(MCM_CST,'') MCM_CST,ISNULL( MCM_CUST_CREDIT_BAL,0) MCM_CUST_CREDIT_BAL,ISNULL( MCM_AREA_CODE,0) MCM_AREA_CODE,ISNULL( MCM_CUST_STATUS,'') MCM_CUST_STATUS,ISNULL( MCM_SALESMAN_CODE,0) MCM_SALESMAN_CODE,ISNULL( MCM_IP_NUMBER,'') MCM_IP_NUMBER, ISNULL(MCM_EMAIL,'') MCM_EMAIL,ISNULL( MCM_TYPE_CODE,0) MCM_TYPE_CODE,ISNULL(MCM_GSTNO,'') MCM_GSTNO,ISNULL(MCM_AADHAR_NO,'') MCM_AADHAR_NO,ISNULL(MCM_STATE_CODE ,0)MCM_STATE_CODE,ISNULL(MCM_EXEMPTED_TYPE,'') MCM_EXEMPTED_TYPE,ISNULL(MCM_REG_TYPE,0) MCM_REG_TYPE,ISNULL(MCM_PANNO,'') MCM_PANNO,ISNULL(MCM_CUST_LOCATION,0) MCM_CUST_LOCATION,ISNULL(mcm_cust_id,'') mcm_cust_id   FROM MED_CUSTOMER_MAST WHERE MCM_CUST_CODE=" & led_code & "", TransactionObj)
                ElseIf ProdName = "RPOS6" Then
                    ' The RPOS6 schema uses different columns, so they are aliased to the RPOS7
                    ' names and the same reading code serves both. Salesman and IP come back as
                    ' empty strings, the group code stands in as MCM_TYPE_CODE, and a missing
                    ' location defaults to 'LOCAL'.
                    dt_get_details = Con.GetDataTable("SELECT isnull(MCM_COMPID,0) MCM_COMPID,isnull(MCM_DIVIID,0) MCM_DIVIID,isnull(MCM_CUST_NAME,'') MCM_CUST_NAME,isnull(MCM_CUST_ADDR1,'') MCM_CUST_ADDR1,isnull(mcm_is_exempted,'')mcm_is_exempted,isnull(MCM_CUST_ADDR2,'')MCM_CUST_ADDR2,isnull(mcm_addr3,'')as MCM_CUST_ADDR3,isnull(MCM_PLACE,'') MCM_PLACE,isnull(MCM_CUST_PIN,'') MCM_CUST_PIN,isnull(MCM_CUST_TEL,'') MCM_CUST_TEL,isnull(MCM_CUST_CREDIT_LIMIT,0)MCM_CUST_CREDIT_LIMIT,isnull(MCM_CREDIT_DAYS,0) MCM_CREDIT_DAYS,isnull( MCM_GST,'') MCM_GST,isnull( MCM_VATTIN,'') MCM_VATTIN, isnull(MCM_CST,'') MCM_CST,isnull( MCM_CUST_CREDIT_BAL,0) MCM_CUST_CREDIT_BAL, isnull(MCM_AREA_CODE,1) MCM_AREA_CODE, isnull(MCM_CUST_STATUS,'') MCM_CUST_STATUS, '' MCM_SALESMAN_CODE, '' MCM_IP_NUMBER,isnull( MCM_EMAIL,'') MCM_EMAIL,ISNULL(mcm_group_code,'') as MCM_TYPE_CODE,isnull(MCM_GSTNO,'') MCM_GSTNO,isnull(MCM_AADHAR_NO,'') MCM_AADHAR_NO,isnull(MCM_STATE_CODE,0) MCM_STATE_CODE,isnull(MCM_EXEMPTED_TYPE,'') MCM_EXEMPTED_TYPE,isnull(MCM_GST_REG_TYPE,0) as MCM_REG_TYPE,isnull(MCM_pan_no,'') as MCM_PANNO, isnull(mcm_location_type,'LOCAL') as MCM_CUST_LOCATION,ISNULL(mcm_cust_id,'') mcm_cust_id FROM MED_CUSTOMER_MAST WHERE MCM_CUST_CODE=" & led_code & "", TransactionObj)
                End If

                ' When no row matches led_code, the ledger call still goes ahead with the declared
                ' defaults.
                If dt_get_details.Rows.Count > 0 Then
                    compid = dt_get_details.Rows(0).Item("MCM_COMPID")
                    diviid = dt_get_details.Rows(0).Item("MCM_DIVIID")
                    led_name = dt_get_details.Rows(0).Item("MCM_CUST_NAME").ToString
                    cust_addr1 = dt_get_details.Rows(0).Item("MCM_CUST_ADDR1").ToString
                    cust_addr2 = dt_get_details.Rows(0).Item("MCM_CUST_ADDR2").ToString
                    cust_addr3 = dt_get_details.Rows(0).Item("MCM_CUST_ADDR3").ToString
                    place = dt_get_details.Rows(0).Item("MCM_PLACE").ToString
                    pincode = dt_get_details.Rows(0).Item("MCM_CUST_PIN").ToString
                    phone = dt_get_details.Rows(0).Item("MCM_CUST_TEL").ToString
                    credit_limit = dt_get_details.Rows(0).Item("MCM_CUST_CREDIT_LIMIT")
                    ' Val turns the stored value into a number, so text that does not parse gives
                    ' 0 rather than an error.
                    credit_days = Val(dt_get_details.Rows(0).Item("MCM_CREDIT_DAYS"))
                    gst_no = dt_get_details.Rows(0).Item("mcm_gst").ToString
                    tin_no = dt_get_details.Rows(0).Item("mcm_vattin").ToString
                    cst_no = dt_get_details.Rows(0).Item("mcm_cst").ToString
                    credit_bal = dt_get_details.Rows(0).Item("MCM_CUST_CREDIT_BAL")
                    area_code = dt_get_details.Rows(0).Item("mcm_area_code")
                    stat = dt_get_details.Rows(0).Item("mcm_cust_status").ToString
                    ip_number = dt_get_details.Rows(0).Item("mcm_ip_number").ToString
                    email = dt_get_details.Rows(0).Item("mcm_email").ToString
                    led_type_code = Val(dt_get_details.Rows(0).Item("mcm_type_code"))
                    ' Going through ToString first means the RPOS6 empty-string salesman becomes 0
                    ' under Val.
                    sman_code = Val(dt_get_details.Rows(0).Item("mcm_SALESMAN_code").ToString)
                    pan_no = IIf(IsDBNull(dt_get_details.Rows(0).Item("MCM_PANNO").ToString), "", Trim(dt_get_details.Rows(0).Item("MCM_PANNO").ToString))
                    cust_id = IIf(IsDBNull(dt_get_details.Rows(0).Item("mcm_cust_id").ToString), "", Trim(dt_get_details.Rows(0).Item("mcm_cust_id").ToString))
                    If ProdName = "RPOS6" Then
                        Is_Tax = Val(dt_get_details.Rows(0).Item("mcm_is_exempted"))
                    End If

                    ledmastercode = ""
                    rev_code_erp = ""
                    ' This is a string variable, so the assignment stores the text "1".
                    dist_type_code = 1
                    gstin = IIf(IsDBNull(dt_get_details.Rows(0).Item("MCM_GSTNO").ToString), "", Trim(dt_get_details.Rows(0).Item("MCM_GSTNO").ToString))
                    aadhar_no = IIf(IsDBNull(dt_get_details.Rows(0).Item("MCM_AADHAR_NO").ToString), "", Trim(dt_get_details.Rows(0).Item("MCM_AADHAR_NO").ToString))
                    ' ISNULL in both queries already replaces nulls here, so the value normally
                    ' comes from the Else branch. For a stored 3, Val gives 3.
                    If IsDBNull(dt_get_details.Rows(0).Item("MCM_REG_TYPE")) Then
                        GST_REGISTER_TYPE = 2
                    Else
                        GST_REGISTER_TYPE = Val(dt_get_details.Rows(0).Item("MCM_REG_TYPE"))
                    End If
                    Location_Type = IIf(IsDBNull(dt_get_details.Rows(0).Item("MCM_CUST_LOCATION").ToString), "LOCAL", Trim(dt_get_details.Rows(0).Item("MCM_CUST_LOCATION").ToString))
                    If IsDBNull(Gst_state_code) Then
                        Gst_state_code = 0
                    Else
                        Gst_state_code = Val(dt_get_details.Rows(0).Item("MCM_STATE_CODE").ToString)
                    End If

                    EXEMPTED_TYPE = IIf(IsDBNull(dt_get_details.Rows(0).Item("MCM_EXEMPTED_TYPE").ToString), "", Trim(dt_get_details.Rows(0).Item("MCM_EXEMPTED_TYPE").ToString))

                    ' A type code of 0 or 1, including one that failed to parse, is replaced by 53
                    ' before it is sent.
                    If led_type_code = 0 Or led_type_code = 1 Then
                        led_type_code = 53
                    End If

                End If
                ' Location_Type is a String, so these assignments store "0", "1" or "2". Example:
                ' "Interstate" becomes "INTERSTATE" after UCase and maps to "1". Any other text is
                ' passed on unchanged. RPOS7 skips this mapping and passes MCM_CUST_LOCATION as it
                ' was read.
                If ProdName = "RPOS6" Then
                    If UCase(Location_Type) = "LOCAL" Then
                        Location_Type = 0
                    ElseIf UCase(Location_Type) = "INTERSTATE" Then
                        Location_Type = 1
                    ElseIf UCase(Location_Type) = "EXPORT" Then
                        Location_Type = 2
                    End If
                End If
            ElseIf MstTblName.ToUpper = "MED_DISTRIBUTOR_MAST" Then
                Dim dist_qrystring As String = ""
                If ProdName = "RPOS7" Then
                    ' The RPOS7 query has no ISNULL, so a null in a column that is converted
                    ' directly (credits, days, balance, company, division, area, currency) raises
                    ' an exception, which the Catch turns into a False result.
                    dist_qrystring = "SELECT MDM_DIST_NAME, MDM_SHORT_NAME,  MDM_DIST_ADDR1, MDM_DIST_ADDR2,MDM_DIST_ADDR3,MDM_DIST_PIN ,MDM_DIST_TEL_OFF,MDM_CREDITS,MDM_DIST_CR_DAYS,MDM_DIST_TNGST_NO, MDM_VAT_TIN, MDM_BALANCE, MDM_COMPID, MDM_DIVIID, MDM_PAN_NO, MDM_DIST_EMAIL_ID, MDM_CHEQUE_PREPARE_NAME, MDM_AREA_CODE, MDM_CURRENCY_ID, MDM_TAG, MDM_TYPE_CODE, MDM_PLACE,MDM_GSTNO,MDM_AADHAR_NO,MDM_STATE_CODE,MDM_REG_TYPE,MDM_LOCATION  FROM MED_DISTRIBUTOR_MAST WHERE MDM_DIST_CODE = " & led_code & ""
                ElseIf ProdName = "RPOS6" Then
                    ' RPOS6 has no area, currency or place columns, so these are selected as empty
                    ' strings. The purchase type and GST registration type are aliased to the
                    ' names used below.
                    dist_qrystring = "SELECT MDM_DIST_NAME, MDM_SHORT_NAME,  MDM_DIST_ADDR1, MDM_DIST_ADDR2,MDM_DIST_ADDR3,MDM_DIST_PIN ,MDM_DIST_TEL_OFF,MDM_CREDITS,MDM_DIST_CR_DAYS,MDM_DIST_TNGST_NO, MDM_VAT_TIN, MDM_BALANCE, MDM_COMPID, MDM_DIVIID,  MDM_PAN_NO, MDM_DIST_EMAIL_ID, MDM_CHEQUE_PREPARE_NAME, '' AS MDM_AREA_CODE,'' AS  MDM_CURRENCY_ID, MDM_TAG, mdm_purc_type AS MDM_TYPE_CODE, '' AS MDM_PLACE, MDM_GSTNO,MDM_AADHAR_NO,MDM_STATE_CODE,MDM_GST_REG_TYPE as MDM_REG_TYPE,MDM_LOCATION FROM MED_DISTRIBUTOR_MAST WHERE MDM_DIST_CODE = " & led_code & ""
                End If


                dt_get_details = Con.GetDataTable(dist_qrystring, TransactionObj)
                If dt_get_details.Rows.Count > 0 Then
                    led_name = dt_get_details.Rows(0).Item("MDM_DIST_NAME").ToString
                    rev_code_erp = dt_get_details.Rows(0).Item("MDM_SHORT_NAME").ToString
                    cust_addr1 = dt_get_details.Rows(0).Item("MDM_DIST_ADDR1").ToString
                    cust_addr2 = dt_get_details.Rows(0).Item("MDM_DIST_ADDR2").ToString
                    cust_addr3 = dt_get_details.Rows(0).Item("MDM_DIST_ADDR3").ToString
                    pincode = dt_get_details.Rows(0).Item("MDM_DIST_PIN").ToString
                    phone = dt_get_details.Rows(0).Item("MDM_DIST_TEL_OFF").ToString
                    credit_limit = dt_get_details.Rows(0).Item("MDM_CREDITS")
                    credit_days = dt_get_details.Rows(0).Item("MDM_DIST_CR_DAYS")
                    gst_no = dt_get_details.Rows(0).Item("MDM_DIST_TNGST_NO").ToString
                    tin_no = dt_get_details.Rows(0).Item("MDM_VAT_TIN").ToString
                    credit_bal = dt_get_details.Rows(0).Item("MDM_BALANCE")
                    compid = dt_get_details.Rows(0).Item("MDM_COMPID")
                    diviid = dt_get_details.Rows(0).Item("MDM_DIVIID")
                    pan_no = dt_get_details.Rows(0).Item("MDM_PAN_NO").ToString
                    email = dt_get_details.Rows(0).Item("MDM_DIST_EMAIL_ID").ToString

                    ' The cheque-preparation name is sent as the ledger master code, and the short
                    ' name was sent as rev_code_erp.
                    ledmastercode = dt_get_details.Rows(0).Item("mdm_cheque_prepare_name").ToString
                    area_code = dt_get_details.Rows(0).Item("mdm_area_code")
                    ' This value is read here but is not passed to ModifyLedger.
                    dist_type_code = dt_get_details.Rows(0).Item("mdm_currency_id")
                    stat = dt_get_details.Rows(0).Item("mdm_tag").ToString
                    led_type_code = Val(dt_get_details.Rows(0).Item("mdm_type_code").ToString)
                    place = dt_get_details.Rows(0).Item("MDM_PLACE").ToString
                    gstin = IIf(IsDBNull(dt_get_details.Rows(0).Item("MDM_GSTNO").ToString), "", Trim(dt_get_details.Rows(0).Item("MDM_GSTNO").ToString))
                    aadhar_no = IIf(IsDBNull(dt_get_details.Rows(0).Item("MDM_AADHAR_NO").ToString), "", Trim(dt_get_details.Rows(0).Item("MDM_AADHAR_NO").ToString))
                    Location_Type = IIf(IsDBNull(dt_get_details.Rows(0).Item("MDM_LOCATION").ToString), "", Trim(dt_get_details.Rows(0).Item("MDM_LOCATION").ToString))
                    ' Unlike the customer branch, a null registration type gives 0 here rather
                    ' than 2.
                    If IsDBNull(dt_get_details.Rows(0).Item("MDM_STATE_CODE")) Then
                        Gst_state_code = 0
                    Else
                        Gst_state_code = Val(dt_get_details.Rows(0).Item("MDM_STATE_CODE"))
                    End If
                    If IsDBNull(dt_get_details.Rows(0).Item("MDM_REG_TYPE")) Then
                        GST_REGISTER_TYPE = 0
                    Else
                        GST_REGISTER_TYPE = Val(dt_get_details.Rows(0).Item("MDM_REG_TYPE"))
                    End If

                    ' Under RPOS6 the type code is always forced to 49. Under other products this
                    ' happens only when the code is 0 or 1.
                    If led_type_code = 0 Or led_type_code = 1 Or ProdName = "RPOS6" Then
                        led_type_code = 49
                    End If
                End If
                ' This branch maps IMPORT to "2", where the customer branch maps EXPORT. It runs
                ' for every product except "DE".
                If Not ProdName = "DE" Then

                    If UCase(Location_Type) = "LOCAL" Then
                        Location_Type = "0"
                    ElseIf UCase(Location_Type) = "INTERSTATE" Then
                        Location_Type = "1"
                    ElseIf UCase(Location_Type) = "IMPORT" Then
                        Location_Type = "2"
                    End If
                End If

            End If
            accdll_returnval = ""

            ' The trailing argument packs extra fields as name=value pairs joined by "##".
            ' Example: aadhar 1234, location "0" and registration type 2 give
            ' "AADHAR_NO=1234##sac_code=1##gst_Code=0##Location_Type=0##GST_REGISTER_TYPE=2".
            accdll_returnval = AccountsDLL.ModifyLedger(compid, diviid, led_type_code, led_code, led_name, stat, rev_code_erp, 1, cust_addr1, cust_addr2, pincode, phone, credit_limit, credit_days, gst_no, cst_no, tin_no, pan_no, "Edit", credit_bal, area_code, cust_addr3, place, CStr(sman_code), ip_number, email, ledmastercode, 0, "", "", "", "", "", "", "N", "", 0, 0, 0, 0, "", "", "", "", "0", cust_id, "0", gstin, Gst_state_code, Is_Tax, EXEMPTED_TYPE, "AADHAR_NO=" & aadhar_no & "##sac_code=" & 1 & "##gst_Code=0##Location_Type=" & Location_Type & "##GST_REGISTER_TYPE=" & GST_REGISTER_TYPE & "")
            If Not "OK" = UCase(accdll_returnval) Then
                Call_AccDLL_Led = False
                ' btnUpdate_Click throws with this text, which triggers the rollback of the whole
                ' save.
                Trac_ledger_modification_error = accdll_returnval
                Exit Function
            Else
                Call_AccDLL_Led = True
            End If
        Catch ex As Exception
            ' An exception here, for example from converting a DBNull, is reported as False, the
            ' same as a refusal, so the caller also rolls back in this case.
            Call_AccDLL_Led = False
            Trac_ledger_modification_error = ex.Message
            WriteErrorLog(ex.Message, True, "frmUpdate", "Call_AccDLL_Led", False, "")
        End Try
    End Function

    ''' <summary>
    ''' Replaces this master's stored layout with the grid's current column widths, visible
    ''' positions and visibility.
    ''' </summary>
    Private Sub saveui_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsaveui.Click

        Dim colIdx As Integer
        Dim colKey As String
        Dim pk As Integer
        Dim width As Integer
        Dim pos As Integer
        Dim show As Boolean
        ' The old rows are deleted first, so a column whose attribute key is missing from
        ' hshgetattpk ends up with no stored layout at all.
        Con.ExecuteQry("delete  from custom_master_bulk_update_layout where cmbul_mst_fk=" & MStPk, False, TransactionObj, 30000)
        For colIdx = 0 To grdData.DisplayLayout.Bands(0).Columns.Count - 1
            width = grdData.DisplayLayout.Bands(0).Columns(colIdx).Width
            pos = grdData.DisplayLayout.Bands(0).Columns(colIdx).Header.VisiblePosition
            show = grdData.DisplayLayout.Bands(0).Columns(colIdx).IsVisibleInLayout
            pk = 0
            colKey = grdData.DisplayLayout.Bands(0).Columns(colIdx).Key
            If hshgetattpk.ContainsKey(colKey) Then
                pk = hshgetattpk(colKey)
            End If
            ' Columns with no attribute pk, such as helper columns, are skipped.
            If pk <> 0 Then
                ' Visibility is stored inverted as a hide flag: a visible column saves 0 and a
                ' hidden one saves 1. Single quotes in the key are doubled so the text literal
                ' stays valid.
                Con.ExecuteQry("insert into custom_master_bulk_update_layout(cmbul_mst_fk,cmbul_att_fk,cmbul_is_hide,cmbul_width,cmbul_order,cmbul_colname) values(" & MStPk & "," & pk & "," & IIf(show, 0, 1) & "," & width & "," & pos & ",'" & Replace(colKey, "'", "''") & "')", False, TransactionObj, 30000)
            End If

        Next

        MessageBox.Show("Design saved successfully", "info", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub resetui_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnresetui.Click
        ' No is the default button, so pressing Enter leaves the layout untouched.
        If Windows.Forms.DialogResult.Yes <> MessageBox.Show("Do you wish to reset the design?", "MELLANIA Bulk Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then
            Exit Sub
        End If
        ' This delete runs outside any transaction and is committed at once. RefreshData then
        ' rebuilds the grid, presumably in its default arrangement.
        Con.ExecuteQry("delete  from custom_master_bulk_update_layout where cmbul_mst_fk=" & MStPk, True, Nothing, 30000)
        RefreshData()
    End Sub

    Private Sub grdData_BeforeColPosChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeColPosChangedEventArgs) Handles grdData.BeforeColPosChanged
        ' When the first moved header reports visible position 0, the move is cancelled, which
        ' keeps the leading column fixed in place.
        If e.ColumnHeaders(0).VisiblePosition = 0 Then
            e.Cancel = True
        End If
    End Sub

    Private Sub grdData_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdData.InitializeLayout

    End Sub

    ''' <summary>
    ''' Saves the edits. A changed row is drawn LavenderBlush and a changed cell in blue (see
    ''' grdData_AfterCellUpdate); of those cells only the bulk-updatable ones are written, to
    ''' Mst_TableName where Mst_MainCol is the row's key, all in one transaction. Customer and
    ''' distributor rows also go to the accounts component, whose transaction ends with this one.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' The rows are collected first so the progress bar maximum is known before any writing
        ' starts.
        Dim changedRows As New List(Of Infragistics.Win.UltraWinGrid.UltraGridRow)
        ' accObj records whether the accounts component was opened, so the Catch rolls it back
        ' only in that case.
        Dim accObj As Boolean = False
        Try
            ' Commits the cell being edited. If its validation refuses the value, nothing is saved.
            grdData.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            If grdData.ActiveCell IsNot Nothing AndAlso grdData.ActiveCell.IsInEditMode Then Exit Sub
            ' UpdateData pushes the pending grid edits into the bound data before the marked rows
            ' are scanned.
            grdData.UpdateData()
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In grdData.Rows
                ' Rows are chosen only by their highlight colour, so a row edited back to its
                ' original value is still saved.
                If row.Appearance.BackColor = Color.LavenderBlush Then changedRows.Add(row)
            Next
            If changedRows.Count = 0 Then
                MsgBox("No changes found to save" & Space(25), MsgBoxStyle.Information, "MELLANIA Bulk Update")
                grdData.Focus()
                Exit Sub
            End If

            ' EnableDisableControls toggles the controls. The Finally block calls it again only
            ' when btnUpdate is still disabled, which restores the controls once.
            EnableDisableControls()
            ProgBar.Maximum = changedRows.Count
            ProgBar.Value = 0
            ProgBar.Visible = True
            ' TransactionObj is a shared field, because Call_AccDLL_Led reads it to see
            ' uncommitted rows.
            TransactionObj = Con.BeginTransaction
            If MstTblName.ToUpper = "MED_CUSTOMER_MAST" Or MstTblName.ToUpper = "MED_DISTRIBUTOR_MAST" Then
                CreateAccObject()
                accObj = True
            End If
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In changedRows
                ' Each row gets a fresh command, so parameter names @p0, @p1 and so on restart for
                ' every row.
                Dim cmd As Object = Con.getCommand()
                cmd.Transaction = TransactionObj
                Dim setList As String = ""
                Dim n As Integer = 0
                For Each cell As Infragistics.Win.UltraWinGrid.UltraGridCell In row.Cells
                    ' Only the cells drawn in blue, meaning edited ones, are written. Untouched
                    ' columns keep their stored values.
                    If cell.Appearance.ForeColor <> Color.Blue Then Continue For
                    Dim col As String = cell.Column.Key
                    ' A category column's display key is mapped back to its attribute name before
                    ' the lookups below.
                    If hshCategName.ContainsKey(col) Then col = Trim(hshCategName(col))
                    ' Columns that are unknown or not flagged for bulk update are skipped even
                    ' when they were edited.
                    If Not hshcol.ContainsKey(col) OrElse hshIsbulkupdate(col) = 0 Then Continue For
                    ' Example: edited columns mapped to NAME and CITY give "NAME=@p0,CITY=@p1".
                    setList = setList & IIf(setList = "", "", ",") & hshcol(col) & "=@p" & n
                    cmd.Parameters.AddWithValue("@p" & n, QryParamValue(col, cell.Value))
                    n = n + 1
                Next
                ' If none of a row's edited cells can be written, the row issues no UPDATE and no
                ' ledger call, but it still advances the progress bar.
                If n > 0 Then
                    cmd.CommandText = "update " & MstTblName & " set " & setList & " where " & MstMainCol & "=@key"
                    ' The row's key comes from the PrmKey cell and matches the table column
                    ' MstMainCol.
                    cmd.Parameters.AddWithValue("@key", row.Cells(PrmKey).Value)
                    cmd.ExecuteNonQuery()
                    ' The accounts component reads the row just written, inside this transaction.
                    If accObj AndAlso Call_AccDLL_Led(row.Cells(PrmKey).Value) = False Then
                        Throw New Exception(Trac_ledger_modification_error)
                    End If
                End If
                ProgBar.Value = ProgBar.Value + 1
            Next
            ' The database commit happens before the accounts commit, and TransactionObj is
            ' cleared at once so that a later exception does not roll back an already committed
            ' transaction.
            Con.CommitTransaction(TransactionObj)
            TransactionObj = Nothing
            If accObj Then AccountsDLL.Commit_Trans()
            ' accObj is cleared so that a failure in the messages or the refresh after the commits
            ' does not trigger a rollback of the accounts component.
            accObj = False
            MsgBox("Details saved" & Space(25), MsgBoxStyle.Information, "MELLANIA Bulk Update")
            RefreshData()
        Catch ex As Exception
            ' The grid is not refreshed, so the user's edits stay on screen, still marked.
            If TransactionObj IsNot Nothing Then Con.RollbackTransaction(TransactionObj)
            ' The field is cleared so that later reads or design saves do not use a dead
            ' transaction.
            TransactionObj = Nothing
            If accObj AndAlso AccountsDLL IsNot Nothing Then AccountsDLL.Rollback_Trans()
            MsgBox("Save failed" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "btnUpdate_Click", False, "")
        Finally
            ProgBar.Visible = False
            ' The check prevents a second toggle when the save ended before the controls were
            ' disabled, for example when no changes were found.
            If btnUpdate.Enabled = False Then EnableDisableControls()
            grdData.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' The parameter value of a cell for the Save, by the rules of FormatQryValue: an empty Int or
    ''' Money is 0, Text is a string (an empty one '') and Date a date. Other values pass unchanged.
    ''' </summary>
    Private Function QryParamValue(ByVal col As String, ByVal Val As Object) As Object
        ' The hshDtype lookup assumes col has an entry. Every caller passes a column that has
        ' already passed the hshcol checks.
        Dim strDtype As String = hshDtype(col).ToString().ToUpper
        If strDtype = "INT" Or strDtype = "MONEY" Then
            ' A DBNull cell gives "" from ToString, so an empty Int or Money cell is saved as 0
            ' rather than as NULL.
            If Val.ToString = "" Then Return 0
            Return Val
        ElseIf strDtype = "TEXT" Then
            ' An empty Text cell becomes an empty string rather than NULL.
            Return Val.ToString
        ElseIf strDtype = "DATE" Then
            ' CDate parses text in the current culture, so a value such as "05/03/2024" depends on
            ' the machine's locale, and text that does not parse throws, which aborts the save.
            Return CDate(Val)
        End If
        Return Val
    End Function
End Class
