' Builds the SELECT statement behind the form's grid from the column metadata stored for the
' current master (MStPk) and vertical (VertID), and records each column's settings in
' caption-keyed tables (hshcol, hshDtype, hshIsbulkupdate and the rest) that the form reads later.
' QueryBuilder reads the attribute rows once, then for each row appends an "expression as
' [caption]" item to SelQry, or to SelQry1 when a GST update template is active. Category columns
' take their header from med_category_hdr and are added only when that category is enabled. After
' the loop the list is wrapped into a full query on MstTblName, and filters chosen by product,
' master and vertical are appended. SelQry and SelQry1 are cleared at the start, but the tables
' are only added to.
Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form
    Sub QueryBuilder()
        Dim ds As DataTable
        ' An empty result is turned into "0" further down, before tabStyle is compared with a
        ' number.
        Dim tabStyle As String = Con.GetValueFromTbl("select tab_style from custom_master where mst_pk=" & MStPk, False, TransactionObj, 30)
        ' Both lists are cleared so that text from an earlier call cannot leak into this query.
        SelQry = "" : SelQry1 = ""
        Dim addsColumn As Boolean
        Dim viewQry As String = ""
        Dim newCatname As String = ""
        ' Holds only the enabled categories of this vertical. Its RowFilter is set again for each
        ' category row, so a category missing from this view gives no grid column.
        Dim catview As DataView = Con.GetDataTable("select MCH_CAT_ANAME,MCH_CAT_DISPLAY_NAME from med_category_hdr where mch_type_code=" & VertID & " and mch_cat_enabled='Y'", TransactionObj).DefaultView
        ' RPOS6 keeps only attributes with col_addin_query <> 0 and sorts by taborder, then
        ' attriborder. The other two queries have no col_addin_query filter.
        If ProdName = "RPOS6" Then
            ds = Con.GetDataTable("select attriborder,Attrib_pk,Col_Name,Col_UniqID,ltrim(rtrim(Col_Caption)) as Col_Caption,Col_DisplayType,COl_Datatype,Col_Display_Pattern, Col_Length,Col_MaxVal,Col_AllowNull,Col_AllCaps,Col_Editable,Col_ListItems,Col_SQL, Col_NoDuplicates, COL_DONTALLOWSPLCHAR, Col_Isin_BulkCondition, Col_Isin_BulkUpdate,Col_LookUpSql,Col_ListID,Col_ListCol, Col_LockInEdit,Col_Defa,Col_Defa_ID,col_cant_hide,col_addin_viewquery,col_isin_bulkupdate,COL_HIDE_4_GSTUPDATE  from getMasterAttributes where Mst_pk= " & MStPk & " and vert_fk in (0," & VertID & ") and col_addin_query <>0 and (CEL_IS_" & EditionShortName & " = 1 or CEL_DEPENDENT_MENUID in(select MEGD_MENU_ID from MED_MENU_GROUP_HDR inner join  MED_MENU_GROUP_dtl on megh_group_id = MEGD_GROUP_ID where MEGH_ISACTIVATED='Y'))group by attriborder,Attrib_pk,Col_Name,Col_UniqID,ltrim(rtrim(Col_Caption)) ,Col_DisplayType,COl_Datatype,Col_Display_Pattern, Col_Length,Col_MaxVal,Col_AllowNull,Col_AllCaps,Col_Editable,Col_ListItems,Col_SQL, Col_NoDuplicates,COL_HIDE_4_GSTUPDATE,COL_DONTALLOWSPLCHAR, Col_Isin_BulkCondition, Col_Isin_BulkUpdate, Col_LookUpSql, Col_ListID, Col_ListCol, Col_LockInEdit, Col_Defa, Col_Defa_ID, col_cant_hide,col_addin_viewquery,col_isin_bulkupdate,taborder,attriborder order by taborder,attriborder", TransactionObj)
        Else
            ' With Option Strict off, the comparison below turns the string into a number. A blank
            ' string cannot be converted and would throw, so it becomes "0".
            If tabStyle = "" Then
                tabStyle = "0"
            End If
            ' Tab style 1 sorts the columns by COL_USERORDER. Any other value sorts by taborder,
            ' then attriborder.
            If tabStyle = 1 Then

                ds = Con.GetDataTable("select attriborder,Attrib_pk,Col_Name,Col_UniqID,ltrim(rtrim(Col_Caption)) as Col_Caption,Col_DisplayType,Col_Display_Pattern,COl_Datatype,Col_Length,Col_MaxVal,Col_AllowNull,Col_AllCaps,Col_Editable,Col_ListItems,Col_SQL, Col_NoDuplicates,COL_DONTALLOWSPLCHAR, Col_Isin_BulkCondition, Col_Isin_BulkUpdate,Col_LookUpSql,Col_ListID,Col_ListCol,Col_LockInEdit,Col_Defa,Col_Defa_ID,col_cant_hide,col_addin_viewquery,col_isin_bulkupdate,COL_HIDE_4_GSTUPDATE  from getMasterAttributes where Mst_pk= " & MStPk & " and vert_fk in (0," & VertID & ") and (CEL_IS_" & EditionShortName & " = 1 or CEL_DEPENDENT_MENUID in(select MEGD_MENU_ID from MED_MENU_GROUP_HDR inner join  MED_MENU_GROUP_dtl on megh_group_id = MEGD_GROUP_ID where MEGH_ISACTIVATED='Y'))group by attriborder,Attrib_pk,Col_Name,Col_UniqID,ltrim(rtrim(Col_Caption)) ,Col_DisplayType,COl_Datatype,Col_Display_Pattern, Col_Length,Col_MaxVal,Col_AllowNull,Col_AllCaps,Col_Editable,Col_ListItems,Col_SQL, Col_NoDuplicates,COL_DONTALLOWSPLCHAR, Col_Isin_BulkCondition, Col_Isin_BulkUpdate, Col_LookUpSql, Col_ListID, COL_HIDE_4_GSTUPDATE,Col_ListCol, Col_LockInEdit, Col_Defa, Col_Defa_ID, col_cant_hide,col_addin_viewquery,col_isin_bulkupdate,taborder,attriborder,COL_USERORDER order by COL_USERORDER", TransactionObj)
            Else

                ds = Con.GetDataTable("select attriborder,Attrib_pk,Col_Name,Col_UniqID,ltrim(rtrim(Col_Caption)) as Col_Caption,Col_DisplayType,Col_Display_Pattern,COl_Datatype,Col_Length,Col_MaxVal,Col_AllowNull,Col_AllCaps,Col_Editable,Col_ListItems,Col_SQL, Col_NoDuplicates,COL_DONTALLOWSPLCHAR, Col_Isin_BulkCondition, Col_Isin_BulkUpdate,Col_LookUpSql,Col_ListID,Col_ListCol,Col_LockInEdit,Col_Defa,Col_Defa_ID,col_cant_hide,col_addin_viewquery,col_isin_bulkupdate ,COL_HIDE_4_GSTUPDATE from getMasterAttributes where Mst_pk= " & MStPk & " and vert_fk in (0," & VertID & ") and (CEL_IS_" & EditionShortName & " = 1 or CEL_DEPENDENT_MENUID in(select MEGD_MENU_ID from MED_MENU_GROUP_HDR inner join  MED_MENU_GROUP_dtl on megh_group_id = MEGD_GROUP_ID where MEGH_ISACTIVATED='Y'))group by attriborder,Attrib_pk,Col_Name,Col_UniqID,ltrim(rtrim(Col_Caption)) ,Col_DisplayType,COl_Datatype, Col_Display_Pattern,Col_Length,Col_MaxVal,Col_AllowNull,Col_AllCaps,Col_Editable,Col_ListItems,Col_SQL,COL_HIDE_4_GSTUPDATE, Col_NoDuplicates,COL_DONTALLOWSPLCHAR, Col_Isin_BulkCondition, Col_Isin_BulkUpdate, Col_LookUpSql, Col_ListID, Col_ListCol, Col_LockInEdit, Col_Defa, Col_Defa_ID, col_cant_hide,col_addin_viewquery,col_isin_bulkupdate,taborder,attriborder order by taborder,attriborder", TransactionObj)
            End If

        End If

        ' With no attribute rows, nothing is built and SelQry stays empty.
        If ds.Rows.Count > 0 Then
            For Each row As DataRow In ds.Rows
                addsColumn = False
                Dim CatName As String
                ' The caption without brackets is the key for every settings table below. It is
                ' taken before a category display name can replace the alias, so a table key can
                ' differ from the grid header.
                newCatname = Trim(row("Col_Caption"))
                newCatname = newCatname.Replace("[", "")
                newCatname = newCatname.Replace("]", "")
                ' In a GST update template, only rows flagged COL_HIDE_4_GSTUPDATE = "1" go into
                ' SelQry1. SelQry1 later replaces SelQry, so unflagged rows drop out of that query
                ' even though they are still appended to SelQry.
                If row("COL_HIDE_4_GSTUPDATE").ToString = "1" And IsGSTupdateTemplate Then
                    ' Category columns are recognised by their lookup SQL naming med_category_dtl.
                    ' They are matched to the category header through Col_Name.
                    If row("Col_SQL").ToString.Contains("med_category_dtl") Then
                        catview.RowFilter = "MCH_CAT_ANAME='" & row("Col_Name") & "'"
                        If catview.Count > 0 Then
                            addsColumn = True
                            ' For vertical 1 on RPOS7, category 7 selects mih_generic_cat_name
                            ' instead of its own column. The alias is still the category display
                            ' name.
                            If (VertID = 1 And ProdName = "RPOS7") And UCase(row("Col_Name")) = "MIH_CATEGORY_7" Then
                                SelQry1 &= Space(1) & " mih_generic_cat_name as ["
                                CatName = catview(0).Item("MCH_CAT_DISPLAY_NAME")
                            Else
                                SelQry1 = SelQry1 & Space(1) & row("Col_Name") & " as ["
                                CatName = catview(0).Item("MCH_CAT_DISPLAY_NAME")
                            End If
                            ' The display name is compared, ignoring case, with every row's
                            ' caption, the current row included. A clash adds "1" to the alias, so
                            ' "Brand" becomes [Brand1], and hshCategName gets the key "Brand1"
                            ' mapped to the row's caption.
                            Dim chkdup As Boolean = False
                            For Each drowcat As Object In ds.Rows
                                If CatName.ToUpper = drowcat("Col_Caption").ToString.ToUpper() Then
                                    chkdup = True
                                    Exit For
                                End If
                            Next
                            If chkdup = True Then
                                CatName = CatName.Replace("[", "")
                                CatName = CatName.Replace("]", "")
                                SelQry1 = SelQry1 & CatName & "1],"
                                hshCategName.Add(Trim(CatName) & 1, row("Col_Caption"))
                            Else
                                CatName = CatName.Replace("[", "")
                                CatName = CatName.Replace("]", "")
                                SelQry1 = SelQry1 & CatName & "],"
                                hshCategName.Add(Trim(CatName), row("Col_Caption"))
                            End If
                        End If
                    Else
                        ' A flagged plain column keeps addsColumn False. Its settings are still
                        ' stored, because in a template every row is stored.
                        SelQry1 = SelQry1 & Space(1) & row("Col_Name") & " as ["
                        CatName = row("Col_Caption")
                        CatName = CatName.Replace("[", "")
                        CatName = CatName.Replace("]", "")
                        SelQry1 = SelQry1 & CatName & "],"
                    End If
                Else
                    ' Outside the template, category columns follow the same rules as above, with
                    ' the alias and duplicate suffix written into SelQry.
                    If row("Col_SQL").ToString.Contains("med_category_dtl") Then
                        catview.RowFilter = "MCH_CAT_ANAME='" & row("Col_Name") & "'"
                        If catview.Count > 0 Then
                            addsColumn = True
                            If (VertID = 1 And ProdName = "RPOS7") And UCase(row("Col_Name")) = "MIH_CATEGORY_7" Then
                                SelQry &= Space(1) & " mih_generic_cat_name as ["
                                CatName = catview(0).Item("MCH_CAT_DISPLAY_NAME")
                            Else
                                SelQry = SelQry & Space(1) & row("Col_Name") & " as ["
                                CatName = catview(0).Item("MCH_CAT_DISPLAY_NAME")
                            End If
                            Dim chkdup As Boolean = False
                            For Each drowcat As Object In ds.Rows
                                If CatName.ToUpper = drowcat("Col_Caption").ToString.ToUpper() Then
                                    chkdup = True
                                    Exit For
                                End If
                            Next
                            If chkdup = True Then
                                CatName = CatName.Replace("[", "")
                                CatName = CatName.Replace("]", "")
                                SelQry = SelQry & CatName & "1],"
                                hshCategName.Add(Trim(CatName) & 1, row("Col_Caption"))
                            Else
                                CatName = CatName.Replace("[", "")
                                CatName = CatName.Replace("]", "")
                                SelQry = SelQry & CatName & "],"
                                hshCategName.Add(Trim(CatName), row("Col_Caption"))
                            End If
                        End If
                    ElseIf row("col_addin_viewquery").ToString.Length > 0 Then
                        addsColumn = True
                        viewQry = row("col_addin_viewquery")
                        ' param1 becomes the master's main column name, which ties the subquery to
                        ' each outer row.
                        viewQry = viewQry.Replace("param1", MstMainCol)
                        ' Only the first select expression is kept, because a subquery in the
                        ' select list may return just one column. For example, "select a, b from t
                        ' where k=param1" becomes "select a from t where k=<main col>". A "from",
                        ' in any case, must follow the comma, or Substring fails.
                        If viewQry.Contains(",") Then
                            viewQry = viewQry.Substring(0, viewQry.IndexOf(",")) & " " & viewQry.Substring(viewQry.IndexOf("from", StringComparison.OrdinalIgnoreCase))

                        End If
                        ' The parentheses let the subquery stand as one select item, for example
                        ' "(select a from t where k=MIH_ITEM_CODE) as [Caption]".
                        SelQry = SelQry & Space(1) & "(" & viewQry & ") as ["
                        CatName = row("Col_Caption")
                        CatName = CatName.Replace("[", "")
                        CatName = CatName.Replace("]", "")
                        SelQry = SelQry & CatName & "],"
                    Else

                        ' Any other attribute selects its column directly, aliased by its
                        ' bracket-free caption.
                        addsColumn = True
                        SelQry = SelQry & Space(1) & row("Col_Name") & " as ["
                        CatName = row("Col_Caption")
                        CatName = CatName.Replace("[", "")
                        CatName = CatName.Replace("]", "")
                        SelQry = SelQry & CatName & "],"
                    End If
                End If

                ' Outside the GST template, settings are kept only for rows that produced a grid
                ' column (addsColumn). In the template, every row's settings are kept.
                If addsColumn = True And IsGSTupdateTemplate = False Then
                    ' hshAttribPk maps the attribute key to the caption, and hshgetattpk maps
                    ' back. A category that was disabled and skipped gets no entries here.
                    hshAttribPk.Add(row("Attrib_pk"), newCatname)
                    hshgetattpk.Add(newCatname, row("Attrib_pk"))
                    hshalwNul.Add(newCatname, row("Col_AllowNull"))
                    hshcol.Add(newCatname, row("Col_Name"))
                    hshUniq.Add(newCatname, row("Col_UniqID"))
                    hshDistype.Add(newCatname, row("Col_DisplayType"))
                    hshDtype.Add(newCatname, row("COl_Datatype"))
                    hshDecpattern.Add(newCatname, row("Col_Display_Pattern"))
                    hshlen.Add(newCatname, row("Col_Length"))
                    hshMax.Add(newCatname, row("Col_MaxVal"))
                    hshcaps.Add(newCatname, row("Col_AllCaps"))
                    hshEditable.Add(newCatname, row("Col_Editable"))
                    hshLst.Add(newCatname, row("Col_ListItems"))
                    hshSQL.Add(newCatname, row("Col_SQL"))
                    hshDup.Add(newCatname, row("Col_NoDuplicates"))
                    ' Nullable settings are stored as "" or 0, so readers of these tables need not
                    ' test for DBNull. Val turns non-numeric text into 0.
                    hshLookup.Add(newCatname, If(IsDBNull(row("Col_LookUpSql")), "", row("Col_LookUpSql")))
                    hshListID.Add(newCatname, If(IsDBNull(row("Col_ListID")), "", row("Col_ListID")))
                    hshListName.Add(newCatname, If(IsDBNull(row("Col_ListCol")), "", row("Col_ListCol")))
                    hshLock.Add(newCatname, If(IsDBNull(row("Col_LockInEdit")), 0, Val(row("Col_LockInEdit"))))
                    hshDefID.Add(newCatname, If(IsDBNull(row("Col_Defa_ID")), "", Trim(row("Col_Defa_ID"))))
                    hshDefName.Add(newCatname, If(IsDBNull(row("Col_Defa")), "", Trim(row("Col_Defa"))))
                    hshCantHide.Add(newCatname, If(IsDBNull(row("col_cant_hide")), 0, Val(row("col_cant_hide"))))
                    hshVwQry.Add(newCatname, If(IsDBNull(row("col_addin_viewquery")), "", row("col_addin_viewquery")))
                    ' For vertical 44, master 1, a non-service user with showOnlyApitem set, only
                    ' sale tax code, purchase tax code, minimum quantity and maximum quantity can
                    ' be bulk updated. Every other column is stored as 0.
                    If VertID = 44 And MStPk = 1 And IsItServiceUser <> 1 And showOnlyApitem = True Then
                        If row("Col_Name") = "MIH_SALETAX_CODE" Or row("Col_Name") = "MIH_PURTAX_CODE" Or row("Col_Name") = "MIH_ITEM_MIN_QTY" Or row("Col_Name") = "MIH_ITEM_MAX_QTY" Then
                            hshIsbulkupdate.Add(newCatname, 1)
                        Else
                            hshIsbulkupdate.Add(newCatname, 0)
                        End If
                    Else
                        ' In all other cases the stored flag decides, and a null flag counts as 1,
                        ' so the column can be bulk updated.
                        hshIsbulkupdate.Add(newCatname, If(IsDBNull(row("col_isin_bulkupdate")), 1, Val(row("col_isin_bulkupdate"))))
                    End If

                    ' Only a non-zero flag is stored. A caption absent from hshdontallowsplchar has no
                    ' special-character limit.
                    If Not IsDBNull(row("COL_DONTALLOWSPLCHAR")) Then
                        If Val(row("COL_DONTALLOWSPLCHAR")) <> 0 Then
                            hshdontallowsplchar.Add(newCatname, Val(row("COL_DONTALLOWSPLCHAR")))
                        End If
                    End If
                ElseIf IsGSTupdateTemplate Then
                    ' Unlike the branch above, this stores settings even for rows that added no
                    ' column. It also leaves out the special-character flag.
                    hshAttribPk.Add(row("Attrib_pk"), newCatname)
                    hshgetattpk.Add(newCatname, row("Attrib_pk"))
                    hshalwNul.Add(newCatname, row("Col_AllowNull"))
                    hshcol.Add(newCatname, row("Col_Name"))
                    hshUniq.Add(newCatname, row("Col_UniqID"))
                    hshDistype.Add(newCatname, row("Col_DisplayType"))
                    hshDtype.Add(newCatname, row("COl_Datatype"))
                    hshDecpattern.Add(newCatname, row("Col_Display_Pattern"))
                    hshlen.Add(newCatname, row("Col_Length"))
                    hshMax.Add(newCatname, row("Col_MaxVal"))
                    hshcaps.Add(newCatname, row("Col_AllCaps"))
                    hshEditable.Add(newCatname, row("Col_Editable"))
                    hshLst.Add(newCatname, row("Col_ListItems"))
                    hshSQL.Add(newCatname, row("Col_SQL"))
                    hshDup.Add(newCatname, row("Col_NoDuplicates"))
                    hshLookup.Add(newCatname, If(IsDBNull(row("Col_LookUpSql")), "", row("Col_LookUpSql")))
                    hshListID.Add(newCatname, If(IsDBNull(row("Col_ListID")), "", row("Col_ListID")))
                    hshListName.Add(newCatname, If(IsDBNull(row("Col_ListCol")), "", row("Col_ListCol")))
                    hshLock.Add(newCatname, If(IsDBNull(row("Col_LockInEdit")), 0, Val(row("Col_LockInEdit"))))
                    hshDefID.Add(newCatname, If(IsDBNull(row("Col_Defa_ID")), "", Trim(row("Col_Defa_ID"))))
                    hshDefName.Add(newCatname, If(IsDBNull(row("Col_Defa")), "", Trim(row("Col_Defa"))))
                    hshVwQry.Add(newCatname, If(IsDBNull(row("col_addin_viewquery")), "", row("col_addin_viewquery")))
                    ' In the template, a flagged column is both bulk-updatable and unhideable, and
                    ' every other column is neither. This matches the rows that went into SelQry1.
                    If If(IsDBNull(row("COL_HIDE_4_GSTUPDATE")), 0, Val(row("COL_HIDE_4_GSTUPDATE"))) = 1 Then
                        hshIsbulkupdate.Add(newCatname, 1)
                        hshCantHide.Add(newCatname, 1)
                    Else
                        hshIsbulkupdate.Add(newCatname, 0)
                        hshCantHide.Add(newCatname, 0)

                    End If
                End If
            Next
            ' The template's query uses only the flagged columns collected in SelQry1.
            If IsGSTupdateTemplate Then SelQry = SelQry1
            ' Drops the trailing comma left by the last "],". At least one column must have been
            ' appended, or the length passed to Substring is -1 and the call throws.
            SelQry = SelQry.Substring(0, SelQry.Length - 1)

            ' with (nolock) reads without taking shared locks. The -1 test leaves out rows whose
            ' main column holds -1. Example result: "Select MIH_ITEM_NAME as [Item Name] from
            ' <table> with (nolock) where MIH_ITEM_CODE<> -1".
            SelQry = "Select " & SelQry & " from " & MstTblName & " with (nolock) where " & MstMainCol & "<> -1"

            If ProdName = "RPOS7" And MStPk = 1 Then
                If VertID = 44 And IsItServiceUser <> 1 And showOnlyApitem = True Then
                    ' With showOnlyApitem set, only item codes below 500000 are listed.
                    SelQry += " AND MIH_item_code < 500000"
                ElseIf VertID = 44 And IsItServiceUser <> 1 And showOnlyApitem = False Then
                    ' Otherwise only codes above 500000 are listed. In both cases, code 500000
                    ' itself is left out.
                    SelQry += " AND MIH_item_code > 500000"
                End If


                ' This lookup passes Nothing rather than TransactionObj. When the ISSCM sequence
                ' value is 1, item codes from 700000 up and rows owned by user SCM are left out.
                If Con.GetValueFromTbl("select msqm_tran_slno from med_seq_mast where msqm_tran_type='ISSCM'", True, Nothing, 30) = 1 Then
                    SelQry += " and mih_item_code < 700000 and MIH_USERID<>'SCM' "
                End If
            ElseIf ProdName = "RPOS7" And (MStPk = 3 Or MStPk = 11) Then
                ' isnull counts a NULL is_global as not global, so only rows explicitly marked 1
                ' are excluded.
                SelQry += " AND isnull(is_global,0) <> 1"
            ElseIf ProdName = "RPOS6" And (MStPk = 3 Or MStPk = 5) Then
                SelQry += " AND isnull(is_global,0) <> 1"
            ElseIf MStPk = 109 Then
                ' For master 109, only employees with an id below 5000 are listed, on any product.
                SelQry += " AND Rem_emp_id < 5000"
            End If

        End If

    End Sub

End Class
