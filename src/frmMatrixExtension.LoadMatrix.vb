' Builds the grid table of matrix extension rows for one item: rack, reorder, discount, tax and
' status settings for each combination of up to ten category codes. LoadMatrix first asks how to
' load when mode is empty. It then rebuilds DtMatrix with a fixed column layout and makes the Cat
' columns of the enabled categories its primary key. Next it either hands over to
' LoadNewCombinations with checkForExistence raised, or copies stored rows from med_matrix_extn
' and, when mode is empty, appends the combinations from a second query that are not stored yet.
' FormatLayout runs last on each path that does not throw.
Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds DtMatrix from scratch on each call, so any rows or edits held in it before are
    ''' dropped. itemcode is concatenated into the SQL text as a number, and the item type code is
    ''' read from the third cell of the first GrdHead row.
    ''' </summary>
    Public Sub LoadMatrix(ByVal itemcode As Integer)

        Try
            ' These defaults are used when no choice is asked or the dialog gives a result other
            ' than Yes, No or Cancel. True selects the grouped query over existing stock detail
            ' rows instead of the full cross product of category codes.
            Dim realCombinations As Boolean = True
            ' Cleared before loading; it is raised only around the LoadNewCombinations call below
            ' and lowered again right after it.
            checkForExistence = False
            Dim useFilter As Boolean
            Dim msg As String

            msg = "How do you like to load data? " & vbCrLf & _
            "1. Click Yes to filter " & vbCrLf & _
            "2. Click No to load Real combinations." & vbCrLf & _
            "3. Click Cancel to all combination "


            ' The choice is asked only when mode is empty. Otherwise useFilter stays False, and the
            ' block at the combination step is skipped as well, so only stored rows load.
            If mode = "" Then

                Dim res As DialogResult
                ' Yes is the default button, so pressing Enter picks the filter path.
                res = MessageBox.Show(Me, msg, "Matrix Extension - Options", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                ' Yes hands loading to LoadNewCombinations. No loads stored rows plus the
                ' combinations found in stock detail rows. Cancel loads stored rows plus every
                ' combination of the item's matrix category codes.
                If res = System.Windows.Forms.DialogResult.Yes Then

                    useFilter = True
                    realCombinations = False

                ElseIf res = System.Windows.Forms.DialogResult.No Then

                    useFilter = False
                    realCombinations = True

                ElseIf res = System.Windows.Forms.DialogResult.Cancel Then

                    useFilter = False
                    realCombinations = False

                Else
                    ' For any other result the grid headers are reset and focus goes to GrdHead,
                    ' but loading still continues below with the default flags.
                    columnHeader()
                    GrdHead.Focus()
                End If

            End If

            ' The Finally block resets the cursor, so it is restored even when loading fails.
            Me.Cursor = Cursors.WaitCursor

            DtMatrix = Nothing
            ' Column order matters because later code addresses Cat columns by index: Code 0, Name
            ' 1, Rack to Box 2 to 4, reorder columns 5 to 10, Disc Type 11, Disc Value 12, Applies
            ' Online 13, GST Code 14, HSN code 15, Ean code 16, Image Path 17, Active Status 18.
            DtMatrix = New DataTable("MatrixExtension")

            Dim dcCode As New DataColumn("Code", GetType(Integer))
            DtMatrix.Columns.Add(dcCode)

            Dim dcName As New DataColumn("Name", GetType(String))
            DtMatrix.Columns.Add(dcName)

            Dim dcRack As New DataColumn("Rack", GetType(String))
            DtMatrix.Columns.Add(dcRack)
            ' With MaxLength set, the table rejects longer text with an exception instead of
            ' truncating it.
            dcRack.MaxLength = 25

            Dim dcShelf As New DataColumn("Shelf", GetType(String))
            DtMatrix.Columns.Add(dcShelf)
            dcShelf.MaxLength = 25

            Dim dcBox As New DataColumn("Box", GetType(String))
            DtMatrix.Columns.Add(dcBox)
            dcBox.MaxLength = 25


            ' The six reorder columns default to 0, so generated combination rows, which never set
            ' them, start at zero.
            Dim dcMin_reorder_qty As New DataColumn("Reorder Min Qty", GetType(Integer))
            DtMatrix.Columns.Add(dcMin_reorder_qty)
            dcMin_reorder_qty.DefaultValue = 0

            Dim dcMax_reorder_qty As New DataColumn("Reorder Max Qty", GetType(Integer))
            DtMatrix.Columns.Add(dcMax_reorder_qty)
            dcMax_reorder_qty.DefaultValue = 0

            Dim dcMin_days_req As New DataColumn("Reorder Min Days", GetType(Integer))
            DtMatrix.Columns.Add(dcMin_days_req)
            dcMin_days_req.DefaultValue = 0


            Dim dcMAx_days_req As New DataColumn("Reorder Max Days", GetType(Integer))
            DtMatrix.Columns.Add(dcMAx_days_req)
            dcMAx_days_req.DefaultValue = 0

            Dim dcMin_inv_value As New DataColumn("Reorder Min Value", GetType(Double))
            DtMatrix.Columns.Add(dcMin_inv_value)
            dcMin_inv_value.DefaultValue = 0

            Dim dcMax_inv_value As New DataColumn("Reorder Max Value", GetType(Double))
            DtMatrix.Columns.Add(dcMax_inv_value)
            dcMax_inv_value.DefaultValue = 0


            ' Disc Type holds display text (empty, Perc or Amount), mapped from the stored numeric
            ' type when rows are loaded.
            Dim dcDiscType As New DataColumn("Disc Type", GetType(String))
            DtMatrix.Columns.Add(dcDiscType)
            dcDiscType.DefaultValue = ""
            Dim dcDiscValue As New DataColumn("Disc Value", GetType(Double))
            DtMatrix.Columns.Add(dcDiscValue)
            dcDiscValue.DefaultValue = 0
            Dim dcApplyOnline As New DataColumn("Applies Online", GetType(String))
            DtMatrix.Columns.Add(dcApplyOnline)
            dcApplyOnline.DefaultValue = ""
            ' GST Code has no default: stored rows set it to 0 explicitly, and generated rows
            ' leave it null.
            Dim dcGstCode As New DataColumn("GST Code", GetType(Integer))
            DtMatrix.Columns.Add(dcGstCode)

            Dim dcHsnCode As New DataColumn("HSN code", GetType(String))
            DtMatrix.Columns.Add(dcHsnCode)
            dcHsnCode.MaxLength = 8


            Dim dcEancode As New DataColumn("Ean code", GetType(String))
            DtMatrix.Columns.Add(dcEancode)
            dcEancode.MaxLength = 20

            Dim dcImagePath As New DataColumn("Image Path", GetType(String))
            DtMatrix.Columns.Add(dcImagePath)
            dcImagePath.MaxLength = 200

            Dim dcActiveStatus As New DataColumn("Active Status", GetType(String))
            DtMatrix.Columns.Add(dcActiveStatus)
            ' Generated rows start active through this default; stored rows overwrite it with Yes
            ' or No.
            dcActiveStatus.DefaultValue = "Yes"


            ' Cat and catName columns alternate from index 19, so CatK sits at 17 + 2K: Cat1 at
            ' 19, Cat2 at 21, up to Cat10 at 37. This method does not set the catName columns.
            Dim dcCat1 As New DataColumn("Cat1", GetType(Integer))
            DtMatrix.Columns.Add(dcCat1)
            dcCat1.DefaultValue = 0

            Dim dcCatName1 As New DataColumn("catName1", GetType(String))
            DtMatrix.Columns.Add(dcCatName1)

            Dim dcCat2 As New DataColumn("Cat2", GetType(Integer))
            DtMatrix.Columns.Add(dcCat2)
            dcCat2.DefaultValue = 0

            Dim dcCatName2 As New DataColumn("catName2", GetType(String))
            DtMatrix.Columns.Add(dcCatName2)

            Dim dcCat3 As New DataColumn("Cat3", GetType(Integer))
            DtMatrix.Columns.Add(dcCat3)
            dcCat3.DefaultValue = 0

            Dim dcCatName3 As New DataColumn("catName3", GetType(String))
            DtMatrix.Columns.Add(dcCatName3)

            Dim dcCat4 As New DataColumn("Cat4", GetType(Integer))
            DtMatrix.Columns.Add(dcCat4)
            dcCat4.DefaultValue = 0

            Dim dcCatName4 As New DataColumn("catName4", GetType(String))
            DtMatrix.Columns.Add(dcCatName4)

            Dim dcCat5 As New DataColumn("Cat5", GetType(Integer))
            DtMatrix.Columns.Add(dcCat5)
            dcCat5.DefaultValue = 0

            Dim dcCatName5 As New DataColumn("catName5", GetType(String))
            DtMatrix.Columns.Add(dcCatName5)

            Dim dcCat6 As New DataColumn("Cat6", GetType(Integer))
            DtMatrix.Columns.Add(dcCat6)
            dcCat6.DefaultValue = 0

            Dim dcCatName6 As New DataColumn("catName6", GetType(String))
            DtMatrix.Columns.Add(dcCatName6)

            Dim dcCat7 As New DataColumn("Cat7", GetType(Integer))
            DtMatrix.Columns.Add(dcCat7)
            dcCat7.DefaultValue = 0

            Dim dcCatName7 As New DataColumn("catName7", GetType(String))
            DtMatrix.Columns.Add(dcCatName7)

            Dim dcCat8 As New DataColumn("Cat8", GetType(Integer))
            DtMatrix.Columns.Add(dcCat8)
            dcCat8.DefaultValue = 0

            Dim dcCatName8 As New DataColumn("catName8", GetType(String))
            DtMatrix.Columns.Add(dcCatName8)

            Dim dcCat9 As New DataColumn("Cat9", GetType(Integer))
            DtMatrix.Columns.Add(dcCat9)
            dcCat9.DefaultValue = 0

            Dim dcCatName9 As New DataColumn("catName9", GetType(String))
            DtMatrix.Columns.Add(dcCatName9)

            Dim dcCat10 As New DataColumn("Cat10", GetType(Integer))
            DtMatrix.Columns.Add(dcCat10)
            dcCat10.DefaultValue = 0

            Dim dcCatName10 As New DataColumn("catName10", GetType(String))
            DtMatrix.Columns.Add(dcCatName10)

            ' Edited, IsNewRow and IsDeleted follow the Cat block at indexes 39, 40 and 41. Rows
            ' read from the database get IsNewRow 0 and generated combinations get 1.
            Dim dcEdited As New DataColumn("Edited", GetType(Integer))
            DtMatrix.Columns.Add(dcEdited)
            dcEdited.DefaultValue = 0

            Dim dcIsNewRow As New DataColumn("IsNewRow", GetType(Integer))
            DtMatrix.Columns.Add(dcIsNewRow)
            dcIsNewRow.DefaultValue = 0

            Dim dcIsDeleted As New DataColumn("IsDeleted", GetType(Integer))
            DtMatrix.Columns.Add(dcIsDeleted)
            dcIsDeleted.DefaultValue = 0

            Dim dt_cat As DataTable
            ' Enabled categories of the item type, in sequence order. Column 0 is the aname and
            ' column 1 the display name. Each later per-category loop walks these rows in this
            ' same order.
            dt_cat = Con.GetDataTable("Select MCH_CAT_ANAME,MCH_CAT_DISPLAY_NAME from med_category_hdr with (nolock) where mch_type_Code = " & CLng(GrdHead.Rows(0).Cells(2).Value) & " and mch_cat_enabled='Y' order by mch_cat_sequence  ", Nothing)

            ' The array is sized to the category count; with no enabled categories it is empty and
            ' the table gets no key.
            Dim dcPrimaryCol(dt_cat.Rows.Count - 1) As DataColumn
            Dim i As Integer
            Dim j As Integer
            ' Walks Cat1, Cat2 and onward by index j + i + 1, with j rising by one each pass: i =
            ' 1 gives 19, i = 2 gives 21, i = 3 gives 23.
            j = 17
            For i = 1 To dt_cat.Rows.Count
                dcPrimaryCol(i - 1) = DtMatrix.Columns(j + i + 1)
                j = j + 1
            Next
            ' With the key set, adding a second row with the same category codes throws a
            ' ConstraintException, which the Catch block reports as a load failure.
            DtMatrix.PrimaryKey = dcPrimaryCol

            If useFilter = True Then

                ' On this path LoadNewCombinations fills DtMatrix itself, and no stored rows are
                ' read here. The flag is lowered before FormatLayout runs.
                checkForExistence = True
                LoadNewCombinations()
                checkForExistence = False
            Else

                ' For product type 4 the name gets a line feed and the text from GetMatrix_name
                ' for the row's ten category codes; other types show the plain item name. isnull
                ' turns null flags into 0 so the Yes/No mapping below works.
                sql = "select mme_item_code," & _
                    "(CASE WHEN MIH_PRODTYPE= 4 then MED_ITEM_HDR.MIH_ITEM_NAME + CHAR(10) + dbo.GetMatrix_name(  mme_item_code,mme_cat1,mme_cat2,mme_cat3,mme_cat4,mme_cat5,mme_cat6,mme_cat7,mme_cat8,mme_cat9,mme_cat10)  " & _
                    "ELSE mih_item_name END) AS ItemName," & _
                    "mme_cat1,mme_cat2,mme_cat3,mme_cat4,mme_cat5,mme_cat6,mme_cat7,mme_cat8, " & _
                    " mme_cat9,mme_cat10,mme_rack,mme_shelf,mme_box,mme_min_qty,mme_max_qty,mme_min_days,mme_max_days,mme_min_value, " & _
                    " mme_max_value,mme_image_path,MME_DISC_TYPE,MME_DISC_VALUE,mme_hsn_code,isnull(mme_applies_online,0) as mme_applies_online,MME_EANCODE,isnull(mme_active_status,0) as mme_active_status from med_matrix_extn with (nolock)" & _
                    " inner join med_item_hdr with (nolock) on mih_item_code = mme_item_code "

                sql = sql & " where mme_item_code = " & itemcode

                ' Set later only if stored rows were loaded; it decides whether each generated
                ' combination is checked against them before it is added.
                Dim hasStoredRows As Boolean = False


                Dim dt As DataTable
                dt = Con.GetDataTable(sql, Nothing)


                Dim dr As DataRow
                dr = DtMatrix.NewRow
                Dim DiscType As String = ""
                Me.Refresh()

                If dt.Rows.Count > 0 Then

                    For Each row As Object In dt.Rows

                        dr = DtMatrix.NewRow
                        dr.Item(dcCode) = row.Item("mme_item_code")
                        dr.Item(dcName) = row.Item("ItemName")
                        dr.Item(dcRack) = row.Item("mme_rack")
                        dr.Item(dcShelf) = row.Item("mme_shelf")
                        dr.Item(dcBox) = row.Item("mme_box")
                        dr.Item(dcMin_reorder_qty) = row.Item("mme_min_qty")
                        dr.Item(dcMax_reorder_qty) = row.Item("mme_max_qty")
                        dr.Item(dcMin_days_req) = row.Item("mme_min_days")
                        dr.Item(dcMAx_days_req) = row.Item("mme_max_days")
                        dr.Item(dcMin_inv_value) = row.Item("mme_min_value")
                        dr.Item(dcMax_inv_value) = row.Item("mme_max_value")
                        dr.Item(dcImagePath) = row.Item("mme_image_path")
                        ' GST Code is 0 for each loaded row; the query does not read it.
                        dr.Item(dcGstCode) = 0
                        ' Any nonzero stored flag shows as Yes. Zero, or null turned into 0 by the
                        ' query, shows as No; for example 1 gives Yes.
                        dr.Item(dcApplyOnline) = IIf(row.Item("mme_applies_online") <> 0, "Yes", "No")
                        dr.Item(dcActiveStatus) = IIf(row.Item("mme_active_status") <> 0, "Yes", "No")
                        ' Null becomes empty text. The comparisons below convert the text to a
                        ' number: 1 gives Perc, 2 gives Amount, empty or 0 gives empty, and any
                        ' other value, such as 3, is kept as text.
                        DiscType = IIf(IsDBNull(row.Item("MME_DISC_TYPE")), "", row.Item("MME_DISC_TYPE"))
                        If DiscType = "" Or DiscType = "0" Then
                            DiscType = ""
                        ElseIf DiscType = 1 Then
                            DiscType = "Perc"
                        ElseIf DiscType = 2 Then
                            DiscType = "Amount"
                        End If
                        dr.Item(dcDiscType) = DiscType
                        dr.Item(dcDiscValue) = row.Item("MME_DISC_VALUE")
                        dr.Item(dcHsnCode) = row.Item("mme_hsn_code")
                        dr.Item(dcEancode) = row.Item("MME_EANCODE")
                        dr.Item(dcCat1) = row.Item("mme_cat1")
                        dr.Item(dcCat2) = row.Item("mme_cat2")
                        dr.Item(dcCat3) = row.Item("mme_cat3")
                        dr.Item(dcCat4) = row.Item("mme_cat4")
                        dr.Item(dcCat5) = row.Item("mme_cat5")
                        dr.Item(dcCat6) = row.Item("mme_cat6")
                        dr.Item(dcCat7) = row.Item("mme_cat7")
                        dr.Item(dcCat8) = row.Item("mme_cat8")
                        dr.Item(dcCat9) = row.Item("mme_cat9")
                        dr.Item(dcCat10) = row.Item("mme_cat10")
                        dr.Item(dcEdited) = 0
                        dr.Item(dcIsNewRow) = 0

                        DtMatrix.Rows.Add(dr)

                    Next


                End If

                ' Generated combinations are appended only when mode is empty; with another mode
                ' only stored rows are shown.
                If mode = "" Then
                    Dim matrixItemField As String = ""
                    Dim matrixWhere As String = ""
                    Dim comboName As String
                    Dim cat_count As Integer = 0
                    Dim catCode As String = ""

                    ' joinField collects the conditions that tie the stk, mrp, sell and land
                    ' subqueries to the detail rows of the current combination.
                    Dim joinField As String = " where mid_item_code = " & itemcode
                    Dim sel_cat_query As String = "select "
                    Dim sel_join As String = ""
                    Dim sel_group As String = ""
                    ' Distinct category tuples of the item's detail rows, leaving out rows whose
                    ' prefix is IM. Only the real-combinations query uses this; the other branch
                    ' replaces it.
                    Dim baseQuery As String = " FROM " & _
                            "(SELECT DISTINCT mid_item_code, mid_cat1,mid_cat2,mid_cat3,mid_cat4,mid_cat5,mid_cat6 , mid_cat7, mid_cat8, mid_cat9, mid_cat10  FROM med_item_dtl with (nolock) WHERE MID_MRC_PREFIX <> 'IM' AND MID_ITEM_CODE= " & itemcode & " ) AA  "

                    ' Gives one row per distinct tuple of codes in those detail rows; for example,
                    ' detail rows Red/M, Red/M and Blue/L give two combinations.
                    If realCombinations = True Then
                        sel_group = " group by "
                        For Each rCategory As Object In dt_cat.Rows
                            cat_count = cat_count + 1
                            catCode = "cat" + cat_count.ToString()
                            If sel_cat_query <> "select " Then
                                sel_cat_query = sel_cat_query + ","
                            End If

                            ' A category takes part only if med_category_dtl_matrix has entries
                            ' for its aname and this item. Otherwise it is emitted as code 0 with
                            ' an empty name, so each category still yields a code column and a
                            ' name column in order.
                            If (Con.GetValueFromTbl("Select count(*) from med_category_dtl_matrix with (nolock) where mcdm_cat_aname = '" & rCategory(0).ToString.Replace("'", "''") & "' and mcdm_item_code = " & itemcode, True, Nothing, 30)) > 0 Then
                                sel_cat_query = sel_cat_query + catCode & ".MCD_CAT_code as " & catCode & ", "
                                sel_cat_query = sel_cat_query + catCode & ".MCD_CAT_NAME as [" & rCategory(1).ToString().Replace("]", "]]") & "] "

                                ' The left join keeps detail tuples whose code has no category
                                ' detail row; their code and name come back null.
                                sel_join = sel_join + " left join med_category_dtl " & catCode & " ON " & catCode & ".MCD_CAT_CODE = AA.mid_cat" & cat_count

                                joinField = joinField & " and mid_cat" & cat_count & " = AA.mid_cat" & cat_count
                                sel_group = sel_group + " " + catCode & ".MCD_CAT_code, " & catCode & ".MCD_CAT_NAME,AA.mid_cat" & cat_count & ","
                            Else
                                sel_cat_query = sel_cat_query + " 0 as " + catCode + ""
                                sel_cat_query = sel_cat_query + ", '' as [" & rCategory(1).ToString().Replace("]", "]]") & "]"
                            End If

                        Next

                        sel_cat_query = sel_cat_query + ", (select isnull(sum(mid_bal_stock+mid_temp_qty),0) from med_item_dtl with (nolock) " & joinField & ") stk "
                        sel_cat_query = sel_cat_query + ", (select top 1 isnull(mid_max_rate,0) from med_item_dtl with (nolock) " & joinField & ") mrp "
                        sel_cat_query = sel_cat_query + ", (select top 1 isnull(mid_mrp,0) from med_item_dtl with (nolock) " & joinField & ") sell "
                        sel_cat_query = sel_cat_query + ", (select top 1 isnull(mid_purc_net,0) from med_item_dtl with (nolock) " & joinField & ") land  "


                        ' Mid drops the trailing comma of the group by list; for example ' group
                        ' by cat1.MCD_CAT_code, cat1.MCD_CAT_NAME,AA.mid_cat1,' loses its last
                        ' character.
                        sql = sel_cat_query & baseQuery & sel_join & Mid(sel_group, 1, Len(sel_group) - 1)
                    Else
                        ' All-combinations branch: one alias of med_category_dtl_matrix per
                        ' participating category, cross joined. The result pairs every allowed
                        ' code with every other, even where no stock detail row exists; for
                        ' example 3 colours and 4 sizes give 12 rows.
                        baseQuery = " from "
                        matrixWhere = " Where "
                        For Each rCategory As Object In dt_cat.Rows
                            cat_count = cat_count + 1
                            catCode = "cat" + cat_count.ToString()
                            If sel_cat_query <> "select " Then
                                sel_cat_query = sel_cat_query + ","
                            End If

                            If (Con.GetValueFromTbl("Select count(*) from med_category_dtl_matrix with (nolock) where mcdm_cat_aname = '" & rCategory(0).ToString.Replace("'", "''") & "' and mcdm_item_code = " & itemcode, True, Nothing, 30)) > 0 Then
                                ' The code comes from the matrix table, and the display name is
                                ' looked up for each row from med_category_dtl.
                                sel_cat_query = sel_cat_query + catCode & ".MCDM_CAT_CODE as " & catCode & ", "
                                sel_cat_query = sel_cat_query + "(select mcd_cat_name from med_category_dtl with (nolock) where " & catCode & ".mcdm_cat_code=mcd_cat_code   ) as [" & rCategory(1).ToString().Replace("]", "]]") & "] "

                                If sel_join = "" Then
                                    sel_join = " med_category_dtl_matrix " & catCode
                                Else
                                    sel_join = sel_join + " cross join med_category_dtl_matrix  " & catCode
                                End If
                                ' The first alias supplies the item filter; each further alias is
                                ' tied to it by item code and limited to its own category aname.
                                If matrixWhere = " Where " Then
                                    matrixWhere = matrixWhere & catCode & ".MCDM_ITEM_CODE = " & itemcode & " and " & catCode & ".mcdm_cat_aname = '" & rCategory(0).ToString.Replace("'", "''") & "'"
                                    matrixItemField = " " & catCode & ".MCDM_ITEM_CODE "
                                Else
                                    matrixWhere = matrixWhere & " and " & matrixItemField & " = " & catCode & ".MCDM_ITEM_CODE and " & catCode & ".mcdm_cat_aname='" & rCategory(0).ToString.Replace("'", "''") & "'"
                                End If
                                ' Here the subqueries match detail rows on each alias's matrix
                                ' code, so a combination with no detail rows gets stk 0 and null
                                ' mrp, sell and land.
                                joinField = joinField & " and  mid_cat" & cat_count & "  = " & catCode & ".mcdm_cat_Code "
                            Else
                                sel_cat_query = sel_cat_query + " 0 as " + catCode + ""
                                sel_cat_query = sel_cat_query + ", '' as [" & rCategory(1).ToString().Replace("]", "]]") & "]"
                            End If
                        Next
                        sel_cat_query = sel_cat_query + ", (select isnull(sum(mid_bal_stock+mid_temp_qty),0) from med_item_dtl with (nolock) " & joinField & ") stk "
                        sel_cat_query = sel_cat_query + ", (select top 1 isnull(mid_max_rate,0) from med_item_dtl with (nolock) " & joinField & ") mrp "
                        sel_cat_query = sel_cat_query + ", (select top 1 isnull(mid_mrp,0) from med_item_dtl with (nolock) " & joinField & ") sell "
                        sel_cat_query = sel_cat_query + ", (select top 1 isnull(mid_purc_net,0) from med_item_dtl with (nolock) " & joinField & ") land  "

                        sql = sel_cat_query & baseQuery & sel_join & matrixWhere

                    End If

                    Dim DtNew As DataTable
                    DtNew = Con.GetDataTable(sql, Nothing)

                    ' Any row present now came from med_matrix_extn, so this records whether
                    ' generated combinations need an existence check.
                    If DtMatrix.Rows.Count > 0 Then
                        hasStoredRows = True
                    End If
                    Dim item_name As String
                    ' The plain item name heads each generated row name, unlike stored type 4
                    ' rows, which use GetMatrix_name.
                    item_name = Con.GetValueFromTbl("select mih_item_name from med_item_hdr with (nolock) where mih_item_code=" & itemcode, True, Nothing, 30)

                    Dim k As Integer
                    ' Each result row holds a code and then a name for each category in dt_cat
                    ' order, so category i has its code at 2(i-1) and its name at 2(i-1)+1. The
                    ' stk, mrp, sell and land columns follow.
                    For Each rCategory As Object In DtNew.Rows

                        sql = ""
                        cat_count = 0
                        comboName = item_name
                        Dim filtercat As String = ""
                        ' cat_count steps 0, 2, 4 and onward to give the code index of category i;
                        ' for example, i = 3 reads the code at 4 and the name at 5.
                        For i = 1 To dt_cat.Rows.Count
                            If i <> 1 Then
                                cat_count = cat_count + 2
                            End If
                            ' A category with a null or empty name adds no line to the row name.
                            ' For example, item Shirt with Colour Red and Size M gives Shirt,
                            ' Colour:Red and Size:M on separate lines.
                            If IsDBNull(rCategory(cat_count + 1)) = False Then
                                If rCategory(cat_count + 1) <> "" Then
                                    comboName = comboName & vbCrLf & dt_cat.Rows(i - 1)(1) & ":" & rCategory(cat_count + 1)
                                End If
                            End If
                            ' filtercat grows into an expression for DataTable.Select, such as '
                            ' cat1= 5 and  cat2= 12'.
                            If hasStoredRows = True Then
                                If filtercat <> "" Then
                                    filtercat = filtercat & " and "
                                End If
                                ' The Cat column number is taken from the end of the category's
                                ' aname. That is one character when the aname is shorter than 15
                                ' characters, and two otherwise, so this relies on the aname
                                ' ending in its number.
                                ' A null code is matched as 0, the value its row keeps below.
                                If dt_cat.Rows(i - 1)(0).ToString.Length < 15 Then
                                    filtercat = filtercat & " cat" & dt_cat.Rows(i - 1)(0).ToString.Substring(dt_cat.Rows(i - 1)(0).ToString.Length - 1, 1) & "= " & IIf(IsDBNull(rCategory(cat_count)), 0, rCategory(cat_count))
                                Else
                                    filtercat = filtercat & " cat" & dt_cat.Rows(i - 1)(0).ToString.Substring(dt_cat.Rows(i - 1)(0).ToString.Length - 2, 2) & "= " & IIf(IsDBNull(rCategory(cat_count)), 0, rCategory(cat_count))
                                End If
                            End If

                        Next
                        If hasStoredRows = True Then
                            Dim drExists As DataRow()
                            drExists = DtMatrix.Select(filtercat)
                            ' Only combinations without a matching stored row are added; matched
                            ' ones keep their stored values.
                            If drExists.Length = 0 Then
                                dr = DtMatrix.NewRow
                                dr.Item(dcCode) = itemcode
                                dr.Item(dcName) = comboName
                                j = 17
                                For k = 1 To dt_cat.Rows.Count
                                    ' Code "catK" is written to the Cat column of position k, for
                                    ' example k = 3 goes to index 23 (Cat3). A null code keeps the
                                    ' default 0.
                                    If IsDBNull(rCategory("cat" & k)) = False Then dr.Item(j + k + 1) = rCategory("cat" & k)
                                    j = j + 1
                                Next

                                dr.Item(dcEdited) = 0
                                ' IsNewRow 1 marks rows that came from the generated combinations
                                ' rather than from med_matrix_extn.
                                dr.Item(dcIsNewRow) = 1

                                DtMatrix.Rows.Add(dr)
                            End If
                        Else
                            ' With no stored rows, each generated combination is added without a
                            ' check; a repeated code tuple meets the primary key instead.
                            dr = DtMatrix.NewRow
                            dr.Item(dcCode) = itemcode
                            dr.Item(dcName) = comboName
                            j = 17
                            For k = 1 To dt_cat.Rows.Count
                                If IsDBNull(rCategory("cat" & k)) = False Then
                                    dr.Item(j + k + 1) = rCategory("cat" & k)
                                End If
                                j = j + 1
                            Next
                            dr.Item(dcEdited) = 0
                            dr.Item(dcIsNewRow) = 1

                            DtMatrix.Rows.Add(dr)
                        End If


                    Next
                End If
            End If

            ' Runs after each path that finishes without an exception, including the
            ' LoadNewCombinations path.
            FormatLayout()
        Catch ex As Exception
            ' Any failure in the prompt, queries or row building lands here. DtMatrix keeps
            ' whatever rows were added before the error, and FormatLayout is not called.
            MsgBox("Loading Failed" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmMatrixExtension", "LoadMatrix", False, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub





End Class
