Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Excel
Imports System.Text
Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns an empty string for Nothing or DBNull, otherwise the value's text with each single
    ''' quote doubled so it can sit inside a quoted SQL literal. For example, O'Neil becomes
    ''' O''Neil. Every text value placed between quotes in the queries below passes through here.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Replace(CStr(value), "'", "''")
    End Function

    ''' <summary>
    ''' Saves the matrix grid in four stages. It checks that there are changes, validates the
    ''' min/max pairs of edited rows, and looks for duplicate EAN codes. After the user confirms, it
    ''' writes every delete, insert and update inside one database transaction. Any failed check
    ''' ends the method before anything is written.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim editedEanCodes As New System.Text.StringBuilder
        Dim unchangedEanCodes As New System.Text.StringBuilder
        Dim DiscType As String
        Dim dtValidation As DataTable
        Try

            ' EnableDisableControls is called again in the Finally block. Finally also runs on
            ' each Exit Sub below, so every return path makes both calls.
            EnableDisableControls()
            ' View mode saves nothing. The Finally block still runs.
            If mode = "view" Then Exit Sub
            If DtMatrix Is Nothing Then
                MsgBox("No records to save", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
                GrdMatrix.Focus()
                Exit Sub
            End If
            ' An empty table gets the same message as a missing one.
            If DtMatrix.Rows.Count = 0 Then
                MsgBox("No records to save", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
                GrdMatrix.Focus()
                Exit Sub
            End If
            ' The filter keeps only rows that would cause a write: edited rows that are not
            ' deleted, and deleted rows that already exist in the database (IsNewRow = 0). A row
            ' added and then deleted before saving matches neither side, so it does not count as a
            ' change.
            DtMatrix.DefaultView.RowFilter = "(Edited=1 and isDeleted = 0) or (IsNewRow = 0 and isDeleted = 1)"


            ' The filter only counts pending changes. Both branches clear it again so the view
            ' shows all rows.
            If DtMatrix.DefaultView.Count = 0 Then
                DtMatrix.DefaultView.RowFilter = ""
                MsgBox("No changes found to save", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
                GrdMatrix.ActiveRow = GrdMatrix.Rows(0)
                GrdMatrix.ActiveCell = GrdMatrix.Rows(0).Cells(0)
                GrdMatrix.ActiveCell.Selected = True
                GrdMatrix.Select()
                GrdMatrix.Focus()
                Exit Sub
            Else
                DtMatrix.DefaultView.RowFilter = ""
            End If
            ' Collects duplicates from every check below. It is created by cloning the first
            ' result table that has rows, so later merges share its columns.
            Dim dtDuplicates As DataTable = Nothing
            ' Edited rows are checked for quantity, then days, then value. The first pair whose
            ' minimum exceeds its maximum stops the save and focuses that row's minimum cell. Only
            ' rows that pass all three checks add their EAN code to editedEanCodes. Rows that are
            ' not edited add theirs to unchangedEanCodes.
            For Each r As UltraGridRow In GrdMatrix.Rows
                If r.Cells("Edited").Value = 1 Then
                    ' An empty cell counts as 0. For example, min 10 with an empty max compares 10
                    ' > 0 and fails. Min 5 with max 5 passes.
                    If IIf(IsDBNull(r.Cells("Reorder Min Qty").Value), 0, r.Cells("Reorder Min Qty").Value) > IIf(IsDBNull(r.Cells("Reorder Max Qty").Value), 0, r.Cells("Reorder Max Qty").Value) Then
                        MsgBox("Reorder minimum quantity should not be greater than maximum quantity.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
                        GrdMatrix.ActiveRow = r
                        GrdMatrix.ActiveRow.Selected = True
                        GrdMatrix.ActiveCell = r.Cells("Reorder Min Qty")
                        GrdMatrix.ActiveCell.Selected = True
                        GrdMatrix.Select()
                        GrdMatrix.Focus()
                        Exit Sub
                    ElseIf IIf(IsDBNull(r.Cells("Reorder Min Days").Value), 0, r.Cells("Reorder Min Days").Value) > IIf(IsDBNull(r.Cells("Reorder Max Days").Value), 0, r.Cells("Reorder Max Days").Value) Then
                        MsgBox("Reorder minimum days should not be greater than maximum days.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
                        GrdMatrix.ActiveRow = r
                        GrdMatrix.ActiveRow.Selected = True
                        GrdMatrix.ActiveCell = r.Cells("Reorder Min Days")
                        GrdMatrix.ActiveCell.Selected = True
                        GrdMatrix.Select()
                        GrdMatrix.Focus()
                        Exit Sub
                    ElseIf IIf(IsDBNull(r.Cells("Reorder Min Value").Value), 0, r.Cells("Reorder Min Value").Value) > IIf(IsDBNull(r.Cells("Reorder Max Value").Value), 0, r.Cells("Reorder Max Value").Value) Then
                        MsgBox("Reorder minimum Value should not be greater than maximum value.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Matrix Extension")
                        GrdMatrix.ActiveRow = r
                        GrdMatrix.ActiveRow.Selected = True
                        GrdMatrix.ActiveCell = r.Cells("Reorder Min Value")
                        GrdMatrix.ActiveCell.Selected = True
                        GrdMatrix.Select()
                        GrdMatrix.Focus()
                        Exit Sub
                    ElseIf r.Cells("Ean Code").Text.Trim <> "" Then
                        ' A comma goes in front of each code except the first one written. This
                        ' yields a list such as 'ABC','DEF' for an SQL IN clause.
                        If GrdMatrix.Rows.IndexOf(r) <> 0 AndAlso editedEanCodes.ToString <> "" Then editedEanCodes.Append(",")
                        ' Codes are trimmed and upper-cased before quoting. For example, " abc "
                        ' becomes 'ABC'.
                        editedEanCodes.AppendFormat("'{0}'", EscapeSqlText(Trim(r.Cells("Ean code").Text.ToUpper)))
                    End If
                Else
                    If r.Cells("Ean Code").Text.Trim <> "" Then
                        If GrdMatrix.Rows.IndexOf(r) <> 0 AndAlso unchangedEanCodes.ToString <> "" Then unchangedEanCodes.Append(",")
                        unchangedEanCodes.AppendFormat("'{0}'", EscapeSqlText(Trim(r.Cells("Ean code").Text.ToUpper)))
                    End If
                End If
                ' Every row with an EAN code, edited or not, is checked against Matrix Vs Eancode.
                ' A row for the same item code and EAN with a non-zero selling rate counts as a
                ' duplicate.
                If r.Cells("Ean Code").Text.Trim <> "" Then
                    Dim sqlMatrixEancode As String = "select mme_eancode as [EAN Code],mme_item_code as [Item Code],'The given eancode is already available in Matrix Vs Eancode.' as [Duplicated In] from med_matrix_eancode where mme_item_code=" & r.Cells("code").Value & " and mme_eancode='" & EscapeSqlText(r.Cells("Ean Code").Text.Trim) & "' and mme_selling_rate<>0 group by mme_item_code,mme_eancode"
                    Dim dt As DataTable = Con.GetDataTable(sqlMatrixEancode, Nothing)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        ' Clone copies only the columns. Merge then adds the found rows.
                        If dtDuplicates Is Nothing Then dtDuplicates = dt.Clone()
                        dtDuplicates.Merge(dt)

                    End If
                End If
            Next

            ' Each row with MDV_ID = 1 names a table, its EAN column, its item column and a label
            ' for the grid. The rows are taken in MDV_SLNO order.
            dtValidation = Con.GetDataTable("select MDV_TABLE,MDV_MAIN_COL,MDV_TRANSACTION_NAME,MDV_REF_COL from [MED_DUPLICATE_VALIDATION] where MDV_ID = 1 order by MDV_SLNO", Nothing)
            If dtValidation IsNot Nothing Then
                Dim unionSql As New System.Text.StringBuilder
                Dim tblName, transName, mainCol, refCol As String
                Dim dt As DataTable = Nothing
                For Each drVal As DataRow In dtValidation.Rows
                    tblName = drVal("MDV_TABLE")
                    mainCol = drVal("MDV_MAIN_COL")
                    refCol = drVal("MDV_REF_COL")
                    transName = drVal("MDV_TRANSACTION_NAME")
                    If editedEanCodes.ToString <> "" Then
                        ' The edited codes are looked up directly in each configured table. For
                        ' MED_MATRIX_EANCODE, only rows with a non-zero selling rate count.
                        dt = Con.GetDataTable("select " & mainCol & " as [EAN Code]," & refCol & " as [Item Code],'" & transName & "' as [Duplicated In] from " & tblName & " where " & mainCol & " in (" & editedEanCodes.ToString & ") " & IIf(tblName.ToUpper = "MED_MATRIX_EANCODE", " and mme_selling_rate<>0 ", "") & " group by " & mainCol & "," & refCol & "", Nothing)
                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                            ' Only the rows of other items are duplicates.
                            For Each own As DataRow In dt.Select("[Item Code] = " & GrdMatrix.Rows(0).Cells("code").Value)
                                ' dt.Select returns an array, so removing rows from dt while
                                ' looping over it does not disturb the loop. The first grid row's
                                ' code is taken as the item being saved.
                                dt.Rows.Remove(own)
                            Next
                            If dt.Rows.Count > 0 Then
                                If dtDuplicates Is Nothing Then dtDuplicates = dt.Clone()
                                dtDuplicates.Merge(dt)
                            End If
                        End If
                    End If
                    dt = Nothing
                    ' The unchanged codes are not queried table by table. One UNION ALL query over
                    ' all configured tables is built here and is run only when there are unchanged
                    ' codes.
                    If dtValidation.Rows.IndexOf(drVal) <> 0 Then unionSql.Append(" union all ")
                    If unchangedEanCodes.ToString <> "" Then
                        unionSql.Append("select " & mainCol & " as [EAN Code]," & refCol & " as [Item Code],'" & transName & "' as [Duplicated In] from " & tblName & " where " & mainCol & " in (" & unchangedEanCodes.ToString & ")")
                        ' For these two tables, rows of the item being saved are excluded in SQL.
                        ' The edited-code path removes them from the result in memory instead.
                        If tblName.ToUpper = "MED_MATRIX_EXTN" Or tblName.ToUpper = "MED_MATRIX_EANCODE" Then
                            unionSql.Append(" and MME_ITEM_CODE <> " & GrdMatrix.Rows(0).Cells("code").Value)
                        End If
                    End If
                Next

                If unchangedEanCodes.ToString <> "" Then
                    ' Grouping yields each distinct EAN code found in any configured table once.
                    ' The condition count > 0 keeps every group.
                    Dim DtDuplicate As DataTable = Con.GetDataTable("select a.[EAN Code] from (" & unionSql.ToString & ") a group by [EAN Code] having count([Ean code]) > 0", Nothing)
                    Dim DuplicateCode As New System.Text.StringBuilder
                    If DtDuplicate IsNot Nothing AndAlso DtDuplicate.Rows.Count > 0 Then
                        For Each dr As DataRow In DtDuplicate.Rows
                            If DtDuplicate.Rows.IndexOf(dr) <> 0 Then DuplicateCode.Append(",")
                            DuplicateCode.Append("'" & EscapeSqlText(dr("EAN Code").ToString) & "'")
                        Next
                        dt = Nothing
                        ' The union is run again, limited to those codes, to get each code's item
                        ' and source label.
                        dt = Con.GetDataTable("select a.[EAN Code],a.[Item Code],[Duplicated in] from (" & unionSql.ToString & ") a where a.[ean code] in (" & DuplicateCode.ToString & ")", Nothing)
                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                            If dtDuplicates Is Nothing Then dtDuplicates = dt.Clone()
                            ' With MissingSchemaAction.Ignore, any column that dtDuplicates lacks
                            ' is dropped rather than added.
                            dtDuplicates.Merge(dt, True, MissingSchemaAction.Ignore)
                        End If
                    End If
                End If

                ' Any duplicate from any check opens the DuplicateEancode form listing them and
                ' ends the save before the confirmation prompt.
                If dtDuplicates IsNot Nothing AndAlso dtDuplicates.Rows.Count > 0 Then
                    DuplicateEancode.UltraGrid1.DataSource = dtDuplicates
                    DuplicateEancode.Show()
                    Exit Sub
                End If
            End If

            ' Any answer other than Yes returns to the grid without writing anything.
            If MessageBox.Show("Do you wish to save matrix combinations?", "Matrix Extension", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                GrdMatrix.Select()
                GrdMatrix.Focus()
                Exit Sub
            End If
            Cursor = Cursors.WaitCursor
            ' Every write from here until the commit uses this transaction, so the Catch block can
            ' roll all of them back together.
            TransactionObj = Con.BeginTransaction
            ' These ten updates fill null categories with 0 across the whole table, not only for
            ' this item. The delete and update statements below match rows with MME_CATn = value,
            ' and a NULL column never satisfies such an equality.
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT1 = 0 where MME_CAT1 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT2 = 0 where MME_CAT2 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT3 = 0 where MME_CAT3 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT4 = 0 where MME_CAT4 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT5 = 0 where MME_CAT5 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT6 = 0 where MME_CAT6 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT7 = 0 where MME_CAT7 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT8 = 0 where MME_CAT8 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT9 = 0 where MME_CAT9 is null", False, TransactionObj, 30000)
            Con.ExecuteQry("update MED_MATRIX_EXTN set MME_CAT10 = 0 where MME_CAT10 is null", False, TransactionObj, 30000)
            ' In the first pass, rows marked deleted that already exist are removed from
            ' med_matrix_extn. Their Matrix Vs Eancode rows are removed only where the selling
            ' rate is 0, so rows with a rate stay. All deletes run before any insert or update.
            For Each f In DtMatrix.Rows
                If f("isdeleted") = 1 And f("IsNewRow") = 0 Then
                    sql = "Delete from med_matrix_extn where MME_ITEM_CODE = " & f("Code")
                    sql = sql & " and MME_CAT1 = " & f("Cat1") & " and MME_CAT2 = " & f("Cat2") & " and MME_CAT3 = " & f("Cat3") & " " _
                        & "and MME_CAT4 = " & f("Cat4") & " and MME_CAT5 = " & f("Cat5") & " " _
                        & "and MME_CAT6 = " & f("Cat6") & " and MME_CAT7 = " & f("Cat7") & " " _
                        & "and MME_CAT8 = " & f("Cat8") & " and MME_CAT9 = " & f("Cat9") & " " _
                        & "and MME_CAT10 = " & f("Cat10")
                    Con.ExecuteQry(sql, False, TransactionObj, 30000)
                    sql = "Delete from med_matrix_eancode where MME_ITEM_CODE = " & f("Code")
                    sql = sql & " and MME_CAT1 = " & f("Cat1") & " and MME_CAT2 = " & f("Cat2") & " and MME_CAT3 = " & f("Cat3") & " " _
                        & "and MME_CAT4 = " & f("Cat4") & " and MME_CAT5 = " & f("Cat5") & " " _
                        & "and MME_CAT6 = " & f("Cat6") & " and MME_CAT7 = " & f("Cat7") & " " _
                        & "and MME_CAT8 = " & f("Cat8") & " and MME_CAT9 = " & f("Cat9") & " " _
                        & "and MME_CAT10 = " & f("Cat10") & " and MME_SELLING_RATE=0"
                    Con.ExecuteQry(sql, False, TransactionObj, 30000)
                End If
            Next
            Dim strMmeCode As String = ""
            ' The second pass writes every edited row that is not deleted. New rows are inserted
            ' and stored rows are updated. Rows are matched on item code plus all ten categories.
            For Each r In DtMatrix.Rows
                If r("Edited") = 1 And r("isdeleted") = 0 Then
                    DiscType = IIf(IsDBNull(r("Disc Type")), "", r("Disc Type"))
                    ' An empty or DBNull type becomes "0", "Perc" becomes "1" and "Amount" becomes
                    ' "2". Any other text is kept. The insert writes Val(DiscType), which is 0 for
                    ' non-numeric text, while the update writes the text itself.
                    If DiscType = "" Then DiscType = "0" Else If r("Disc Type") = "Perc" Then DiscType = "1" Else If r("Disc Type") = "Amount" Then DiscType = "2"
                    If r("IsNewRow") = 1 Then
                        ' The reorder and discount figures are written as quoted strings. Applies
                        ' Online and Active Status become 1 only for the text "Yes", otherwise 0.
                        sql = "Insert into med_matrix_extn(MME_ITEM_CODE,MME_CAT1,MME_CAT2,MME_CAT3,MME_CAT4,MME_CAT5," _
                            & " MME_CAT6,MME_CAT7,MME_CAT8,MME_CAT9,MME_CAT10,MME_RACK,MME_SHELF,MME_BOX,MME_MIN_QTY," _
                            & " MME_MAX_QTY,MME_MIN_DAYS,MME_MAX_DAYS,MME_MIN_VALUE,MME_MAX_VALUE,MME_DISC_TYPE,MME_DISC_VALUE,MME_EANCODE,MME_IMAGE_PATH,mme_hsn_code,mme_applies_online,mme_active_status,TS) " _
                            & " Values(" & r("Code") & "," _
                            & r("Cat1") & ", " & "" & r("Cat2") & "," & r("Cat3") & ", " _
                            & "" & r("Cat4") & "," & r("Cat5") & ", " & "" & r("Cat6") & "," _
                            & r("Cat7") & ", " & "" & r("Cat8") & "," & r("Cat9") & ", " _
                            & "" & r("Cat10") & ",'" & EscapeSqlText(r("Rack")) & "', " & "'" & EscapeSqlText(r("Shelf")) & "','" & EscapeSqlText(r("Box")) & "', " & "'" _
                            & EscapeSqlText(r("Reorder Min Qty")) & "','" & EscapeSqlText(r("Reorder Max Qty")) & "', " & "'" & EscapeSqlText(r("Reorder Min Days")) & "','" & EscapeSqlText(r("Reorder Max Days")) & "', " & "'" _
                            & EscapeSqlText(r("Reorder Min Value")) & "','" & EscapeSqlText(r("Reorder Max Value")) & "', " & "'" & Val(DiscType) _
                            & "','" & EscapeSqlText(r("Disc Value")) & "','" & EscapeSqlText(r("Ean code")) & "'," & "'" & EscapeSqlText(r("Image Path")) & "','" & EscapeSqlText(r("HSN code")) & "'," & Val(IIf(r("Applies Online") = "Yes", 1, 0)) & "," & Val(IIf(r("Active Status") = "Yes", 1, 0)) & ", getdate())"
                    Else
                        ' This statement is only built here. It runs at the end of the loop, after
                        ' the Matrix Vs Eancode rows of the same combination are handled.
                        sql = "Update med_matrix_extn set MME_RACK = '" & EscapeSqlText(r("Rack")) & "', " _
                            & "MME_SHELF = '" & EscapeSqlText(r("Shelf")) & "',MME_BOX = '" & EscapeSqlText(r("Box")) & "', " _
                            & "MME_MIN_QTY = '" & EscapeSqlText(r("Reorder Min Qty")) & "',MME_MAX_QTY = '" & EscapeSqlText(r("Reorder Max Qty")) & "', " _
                            & "MME_MIN_DAYS = '" & EscapeSqlText(r("Reorder Min Days")) & "',MME_MAX_DAYS = '" & EscapeSqlText(r("Reorder Max Days")) & "', " _
                            & "MME_MIN_VALUE = '" & EscapeSqlText(r("Reorder Min value")) & "',MME_MAX_VALUE = '" & EscapeSqlText(r("Reorder Max value")) & "', " _
                            & "MME_DISC_TYPE = '" & EscapeSqlText(DiscType) & "',MME_DISC_VALUE = '" & EscapeSqlText(r("Disc Value")) & "',mme_active_status = " & Val(IIf(r("Active Status") = "Yes", 1, 0)) & ", " _
                            & "MME_EANCODE = '" & EscapeSqlText(r("Ean code")) & "',MME_IMAGE_PATH = '" & EscapeSqlText(r("Image Path")) & "',mme_hsn_code= '" & EscapeSqlText(r("HSN code")) & "',mme_applies_online = " & Val(IIf(r("Applies Online") = "Yes", 1, 0)) & ",TS=getdate() where " _
                            & "MME_ITEM_CODE = " & r("Code") & " " _
                            & " and MME_CAT1 = " & r("Cat1") & " and MME_CAT2 = " & r("Cat2") & " and MME_CAT3 = " & r("Cat3") & " " _
                            & "and MME_CAT4 = " & r("Cat4") & " and MME_CAT5 = " & r("Cat5") & " " _
                            & "and MME_CAT6 = " & r("Cat6") & " and MME_CAT7 = " & r("Cat7") & " " _
                            & "and MME_CAT8 = " & r("Cat8") & " and MME_CAT9 = " & r("Cat9") & " " _
                            & "and MME_CAT10 = " & r("Cat10")
                        ' For a stored row, only the zero-rate Matrix Vs Eancode row of the
                        ' combination is touched. It takes the new code, or it is deleted when the
                        ' code is blank. Rows with a selling rate are left as they are.
                        If r("Ean code").ToString <> "" Then
                            strMmeCode = "Update med_matrix_eancode set MME_EANCODE = '" & EscapeSqlText(r("Ean code")) & "',ts=getdate() where " _
                                & "MME_ITEM_CODE = " & r("Code") & " " _
                                & " and MME_CAT1 = " & r("Cat1") & " and MME_CAT2 = " & r("Cat2") & " and MME_CAT3 = " & r("Cat3") & " " _
                                & "and MME_CAT4 = " & r("Cat4") & " and MME_CAT5 = " & r("Cat5") & " " _
                                & "and MME_CAT6 = " & r("Cat6") & " and MME_CAT7 = " & r("Cat7") & " " _
                                & "and MME_CAT8 = " & r("Cat8") & " and MME_CAT9 = " & r("Cat9") & " " _
                                & "and MME_CAT10 = " & r("Cat10") & " and MME_SELLING_RATE=0"
                        Else
                            strMmeCode = "Delete from med_matrix_eancode where MME_ITEM_CODE = " & r("Code")
                            strMmeCode = strMmeCode & " and MME_CAT1 = " & r("Cat1") & " and MME_CAT2 = " & r("Cat2") & " and MME_CAT3 = " & r("Cat3") & " " _
                                & "and MME_CAT4 = " & r("Cat4") & " and MME_CAT5 = " & r("Cat5") & " " _
                                & "and MME_CAT6 = " & r("Cat6") & " and MME_CAT7 = " & r("Cat7") & " " _
                                & "and MME_CAT8 = " & r("Cat8") & " and MME_CAT9 = " & r("Cat9") & " " _
                                & "and MME_CAT10 = " & r("Cat10") & " and MME_SELLING_RATE=0"
                        End If
                        Con.ExecuteQry(strMmeCode, False, TransactionObj, 30000)
                    End If
                    ' An EAN code not yet in Matrix Vs Eancode gets its row there, for a new row and for a
                    ' stored row given its first code alike.
                    If r("Ean code").ToString <> "" Then
                        ' The count runs inside the transaction, so it sees the update made just
                        ' above. For example, a stored row whose zero-rate entry was just changed
                        ' to the new code counts 1, and no second entry is inserted.
                        If Con.GetValueFromTbl("Select count(mme_eancode) from med_matrix_eancode where mme_eancode = '" & EscapeSqlText(r("Ean code")) & "'", False, TransactionObj, 30) = 0 Then
                            ' Any zero-rate row of the combination is removed first, so the insert
                            ' below leaves only one such row for it.
                            strMmeCode = "Delete from med_matrix_eancode where MME_ITEM_CODE = " & r("Code")
                            strMmeCode = strMmeCode & " and MME_CAT1 = " & r("Cat1") & " and MME_CAT2 = " & r("Cat2") & " and MME_CAT3 = " & r("Cat3") & " " _
                                & "and MME_CAT4 = " & r("Cat4") & " and MME_CAT5 = " & r("Cat5") & " " _
                                & "and MME_CAT6 = " & r("Cat6") & " and MME_CAT7 = " & r("Cat7") & " " _
                                & "and MME_CAT8 = " & r("Cat8") & " and MME_CAT9 = " & r("Cat9") & " " _
                                & "and MME_CAT10 = " & r("Cat10") & " and MME_SELLING_RATE=0"
                            Con.ExecuteQry(strMmeCode, False, TransactionObj, 30000)
                            strMmeCode = "Insert into med_matrix_eancode(MME_ITEM_CODE,MME_CAT1,MME_CAT2,MME_CAT3,MME_CAT4,MME_CAT5," _
                                & " MME_CAT6,MME_CAT7,MME_CAT8,MME_CAT9,MME_CAT10, MME_EANCODE,MME_SELLING_RATE,TS) " _
                                & " Values(" & r("Code") & "," _
                                & r("Cat1") & ", " & "" & r("Cat2") & "," & r("Cat3") & ", " _
                                & "" & r("Cat4") & "," & r("Cat5") & ", " & "" & r("Cat6") & "," _
                                & r("Cat7") & ", " & "" & r("Cat8") & "," & r("Cat9") & ", " _
                                & "" & r("Cat10") & ",'" & EscapeSqlText(r("Ean code")) & "',0,getdate())"
                            Con.ExecuteQry(strMmeCode, False, TransactionObj, 30000)
                        End If
                    End If
                    ' The med_matrix_extn insert or update built earlier runs here, last for each
                    ' row.
                    Con.ExecuteQry(sql, False, TransactionObj, 30000)
                End If
            Next
            ' The sysobjects lookup checks that the user table nt_ver_update exists before it is
            ' queried. A notification row is queued only when that table exists and has rows. The
            ' row is part of the same transaction.
            If Con.GetValueFromTbl("select count(uid) as ID from sysobjects where type = 'U' and name ='nt_ver_update'", False, TransactionObj, 30) > 0 Then
                If Con.GetValueFromTbl("select count(VER) as Id from nt_ver_update", False, TransactionObj, 30) > 0 Then Con.ExecuteQry("INSERT INTO MED_NOTIFY_TRANS (MNT_NAME,MNT_VALUE,MNT_STATUS) VALUES ('MATRIXEXTN',0,'P')", False, TransactionObj, 30000)
            End If
            If Not TransactionObj Is Nothing Then Con.CommitTransaction(TransactionObj)
            ' Committed: the Catch below has nothing left to roll back.
            TransactionObj = Nothing
            ' Space(25) pads the text with 25 spaces, which widens the message box.
            MsgBox("Details saved" & Space(25), MsgBoxStyle.Information, "Matrix Extension")
            ' columnHeader empties GrdMatrix and DtMatrix and clears the chosen item. Focus then
            ' returns to the item row of the header grid so the next item can be picked.
            columnHeader()
            GrdHead.ActiveRow = GrdHead.Rows(1)
            GrdHead.ActiveCell = GrdHead.Rows(1).Cells(1)
            GrdHead.ActiveCell.Selected = True
            GrdHead.Select()
            GrdHead.Focus()
        Catch ex As Exception
            ' Failures from validation, the database and the writes all end here. The message
            ' shows only the exception text.
            If Not TransactionObj Is Nothing Then Con.RollbackTransaction(TransactionObj)
            MsgBox("Save failed : " & vbCrLf & ex.Message)
        Finally
            ' Finally runs on every exit, including each early Exit Sub, so the wait cursor is
            ' always reset.
            Me.Cursor = Cursors.Default
            EnableDisableControls()
        End Try
    End Sub

End Class
