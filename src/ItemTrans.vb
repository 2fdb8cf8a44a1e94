Imports System.Data.SqlClient
''' <summary>
''' Holds filter criteria that callers set through the Prop properties, and turns them into SQL text
''' for lookup lists and item transaction history; apart from GetItemStock and the barcode lookup
''' inside GetItemTransaction, its methods only build strings for the caller to run.
''' </summary>
Friend Class ItemTrans
    Private compid As String
    Private diviid As String
    Private locid As String
    Private compName As String
    Private diviName As String
    Private locName As String
    Private catName As String
    Private catCode As String
    Private SupplierCode As String
    Private SupplierName As String
    Private ManufacturerCode As String
    Private ManufacturerName As String
    Private FromDate As String
    Private ToDate As String
    Private Barcode As String
    Private BarType As String
    Private RowID As String
    Private Itemcode As String
    Private ItemName As String
    Private stock As Double
    ''' <summary>
    ''' Stored as Int16, so department values outside -32768 to 32767 fail when assigned through
    ''' PropDepartment.
    ''' </summary>
    Private DeptID As Int16
    Private InvType As Int16
    Private SelCatHdr As String
    ''' <summary>
    ''' Never assigned in this class, so it keeps its default of False and GetItemList adds the
    ''' MIH_TRADE_CONF filter.
    ''' </summary>
    Private ToShowInactive As Boolean
    ''' <summary>
    ''' One-entry cache for GetItemStock: the last code queried and its formatted stock text, kept
    ''' until a different code is requested.
    ''' </summary>
    Private lastItemCode As String
    Private lastItemStock As String

    Public Property PropCompName() As String
        Get
            Return compName
        End Get
        Set(ByVal value As String)
            compName = value
        End Set
    End Property
    Public Property PropDiviName() As String
        Get
            Return diviName
        End Get
        Set(ByVal value As String)
            diviName = value
        End Set
    End Property
    Public Property ProplocName() As String
        Get
            Return locName
        End Get
        Set(ByVal value As String)
            locName = value
        End Set
    End Property
    Public Property PropCatHdr() As String
        Get
            Return SelCatHdr
        End Get
        Set(ByVal value As String)
            SelCatHdr = value
        End Set
    End Property
    ''' <summary>
    ''' A value of "0" means all companies: the list queries then omit their company where clause.
    ''' </summary>
    Public Property PropCompid() As String
        Get
            Return compid
        End Get
        Set(ByVal value As String)
            compid = value
        End Set
    End Property
    Public Property PropDiviid() As String
        Get
            Return diviid
        End Get
        Set(ByVal value As String)
            diviid = value
        End Set
    End Property
    ''' <summary>
    ''' Compared against "0" in GetItemTransaction to decide whether a location column is passed to
    ''' MultiCompanyfilter.
    ''' </summary>
    Public Property PropLocid() As String
        Get
            Return locid
        End Get
        Set(ByVal value As String)
            locid = value
        End Set
    End Property
    ''' <summary>
    ''' CShort narrows the Integer, so an out-of-range value throws OverflowException rather than
    ''' being stored.
    ''' </summary>
    Public Property PropDepartment() As Integer
        Get
            Return DeptID
        End Get
        Set(ByVal value As Integer)
            DeptID = CShort(value)
        End Set
    End Property
    Public Property PropCatName() As String
        Get
            Return catName
        End Get
        Set(ByVal value As String)
            catName = value
        End Set
    End Property
    ''' <summary>
    ''' Holds SQL condition text, not a bare code: GetItemTransaction splices it directly into the
    ''' where clause.
    ''' </summary>
    Public Property PropCatCode() As String
        Get
            Return catCode
        End Get
        Set(ByVal value As String)
            catCode = value
        End Set
    End Property
    Public Property PropSuppCode() As String
        Get
            Return SupplierCode
        End Get
        Set(ByVal value As String)
            SupplierCode = value
        End Set
    End Property
    Public Property PropSuppName() As String
        Get
            Return SupplierName
        End Get
        Set(ByVal value As String)
            SupplierName = value
        End Set
    End Property
    Public Property PropFromDate() As String
        Get
            Return FromDate
        End Get
        Set(ByVal value As String)
            FromDate = value
        End Set
    End Property
    Public Property PropManufactCode() As String
        Get
            Return ManufacturerCode
        End Get
        Set(ByVal value As String)
            ManufacturerCode = value
        End Set
    End Property
    Public Property PropToDate() As String
        Get
            Return ToDate
        End Get
        Set(ByVal value As String)
            ToDate = value
        End Set
    End Property
    Public Property PropBarCode() As String
        Get
            Return Barcode
        End Get
        Set(ByVal value As String)
            Barcode = value
        End Set
    End Property
    ''' <summary>
    ''' GetItemTransaction checks for "U" (unique barcode history) and "CUSTOMBAR" (filter by row
    ''' id); any other value falls back to the item-code filter.
    ''' </summary>
    Public Property PropBarType() As String
        Get
            Return BarType
        End Get
        Set(ByVal value As String)
            BarType = value
        End Set
    End Property
    Public Property PropRowID() As String
        Get
            Return RowID
        End Get
        Set(ByVal value As String)
            RowID = value
        End Set
    End Property
    Public Property PropItemCode() As String
        Get
            Return Itemcode
        End Get
        Set(ByVal value As String)
            Itemcode = value
        End Set
    End Property
    Public Property PropItemName() As String
        Get
            Return ItemName
        End Get
        Set(ByVal value As String)
            ItemName = value
        End Set
    End Property
    ''' <summary>
    ''' Converted with CShort, so an empty or non-numeric string throws, and a fractional string is
    ''' rounded to a whole number.
    ''' </summary>
    Public Property PropInvType() As String
        Get
            Return CStr(InvType)
        End Get
        Set(ByVal value As String)
            InvType = CShort(value)
        End Set
    End Property
    Function getCompList() As String
        ' The '0' row is the "all" choice, matching the "0" sentinel tested on PropCompid and
        ' PropLocid.
        Dim Qstring As String = "select '0' as Code,'<All Company>' as Name union all select mc_id as Code,mc_name as Name from med_Company with(nolock)"
        Return Qstring
    End Function
    Function getDiviList() As String
        ' The appended where clause binds only to the second select of the union, so the '<All
        ' Division>' row is returned even when a company is chosen.
        Dim Qstring As String = "select '0' as Code,'<All Division>' as Name union all select md_id as Code,md_name as Name from med_Division with(nolock) " & IIf(PropCompid <> "0", " where md_compid = " & PropCompid, "")
        Return Qstring
    End Function
    Function getLocaList() As String
        ' As with divisions, the company filter applies only to the location rows, never to the
        ' '<All Location>' row.
        Dim Qstring As String = "select '0' as Code,'<All Location>' as Name union all select ml_id as Code,ml_name as Name from med_location with(nolock)" & IIf(PropCompid <> "0", " where ml_compid = " & PropCompid, "")
        Return Qstring
    End Function
    Function getSuppList() As String
        ' Location codes 1 to 5 map to labels; any other code yields NULL DistributorType. The
        ' inner joins drop distributors without a type row, and a distributor with several type
        ' rows appears once per row.
        Dim Qstring As String = "Select mdm_dist_name Name,mdm_dist_code Code," & _
                                "case when mdm_loc_code = 1 then 'LOCAL' " & _
                                "when mdm_loc_code = 2 then 'INTERSTATE' " & _
                                "when mdm_loc_code = 3 then 'IMPORT' when mdm_loc_code = 4 then 'UNREGISTERED' " & _
                                " when mdm_loc_code = 5 then 'LUMPSUM TAX PAYER' end as DistributorType from med_distributor_mast " & _
                                " inner join MED_DISTRIBUTOR_TYPE_MASTER on MED_DISTRIBUTOR_MAST.MDM_DIST_CODE = MED_DISTRIBUTOR_TYPE_MASTER.MDTM_DIST_CODE" & _
                                " INNER JOIN MED_TYPE_MASTER ON MED_TYPE_MASTER.MTM_TYPE_CODE = MED_DISTRIBUTOR_TYPE_MASTER.MDTM_TYPE_CODE " & _
                                " where mdm_dist_code <> -1"
        Return Qstring
    End Function
    Function getManufacList() As String
        Dim Qstring As String = "select mmm_mfr_name as Name,mmm_mfr_code as Code from med_mfr_mast with (nolock)"
        Return Qstring
    End Function
    ''' <summary>
    ''' A repeat call with the same code returns the cached text without a query; alternating
    ''' between two codes queries every time.
    ''' </summary>
    Function GetItemStock(ByVal code) As String
        If lastItemCode <> code Then
            lastItemCode = code
        Else
            Return lastItemStock
        End If
        ' Val turns a missing or non-numeric result into 0, so the result is always numeric text
        ' with two decimals, e.g. 12.5 becomes "12.50" and no row gives "0.00".
        lastItemStock = Format(Val(Con.GetValueFromTbl("Select mih_item_tot_stock from med_item_hdr with (nolock) where mih_item_code = " & lastItemCode)), "0.00")
        Return lastItemStock
    End Function
    Function getDepList() As String
        ' Returns only active, supported types, with the name column first and the type code
        ' second.
        Dim Qstring As String = "Select MTM_TYPE_NAME,MTM_TYPE_CODE FROM MED_TYPE_MASTER WHERE MTM_TYPE_ACTIVE='Y' and mtm_supported = 'Y' "
        Return Qstring
    End Function

    Function GetCatList() As String
        ' Single quotes in the category header are doubled, e.g. O'Neil becomes O''Neil, so the
        ' literal stays closed; the department number is inserted unquoted.
        Dim Qstring As String = "Select mcd_Cat_code as Code,mcd_cat_name as Name,mcd_cat_barcodeval As Barcode from med_Category_dtl with(nolock) where mcd_type_code = " & PropDepartment & " and mcd_cat_aname = '" & Replace(PropCatHdr, "'", "''") & "' order by mcd_cat_code"
        Return Qstring
    End Function
    Function GetItemList(Optional ByVal Barcode As String = "") As String
        Dim RetString As String
        Dim RetString1 As String
        RetString = ""
        RetString1 = ""
        ' Passes "" and 0 for the location part, so items are filtered by company and division
        ' only.
        RetString1 = MultiCompanyfilter("mih_compid", PropCompid, "mih_diviid", PropDiviid, "", 0)
        ' The fragment is wrapped as " and (...)" so it can follow the where clause built below.
        If Trim(RetString1) <> "" Then
            RetString1 = " and (" & RetString1 & ")"
        End If
        If Trim(Barcode) <> "" Then
        Else
            ' The where clause always starts with the department type, so every later condition
            ' can be appended with " and".
            RetString = "Select mih_item_code as Code,mih_item_name as Name,mih_prodtype from med_item_hdr with (nolock) where mih_mitem_type = " & PropDepartment
            ' IIf evaluates both branches, which is harmless here because both are plain strings.
            RetString = RetString & " " & IIf(Not ToShowInactive, " AND MIH_TRADE_CONF<>'N'", "")
        End If
        Return RetString & RetString1
    End Function
    Function GetItemTransaction() As String
        Dim RetString As String = ""
        Dim RetString1 As String
        Dim TempMulticat As String
        ' Unique barcodes read a separate history source keyed by the barcode's transaction id;
        ' every other case reads VU_ITEMTRANHISTORY.
        If PropBarCode <> "" And PropBarType = "U" Then
            ' The inner GetValueFromTbl call runs while the string is being built, so building
            ' this query already costs one database round trip.
            RetString = "Select tdate as Date,tno as [Ref No],Descr as [Type],nam as Name,landing [Purchase Rate],selling as [Selling Rate],Qty as Quantity," & _
                        "Invno as [Invoice No],ITEMCD as [Item Code],mih_item_name as [Item Name],SmanName as [Sales Man]," & _
                        "mmm_mfr_name as Manufacturer,mc_name as Company,md_name as Division,ml_name as Location " & _
                        "FROM ItemUniquBarcodehistory where mid_invtype = " & PropInvType & " and unq_tran_id=" & Con.GetValueFromTbl("select mub_id from med_unique_barcode with (nolock) where mub_barcodevalue='" & Replace(PropBarCode, "'", "''") & "' ") & ""
            ' Both dates give an inclusive range. A single date matches that one day exactly,
            ' whether it comes from the from or the to property. No dates adds no date filter.
            If PropFromDate <> "" And PropToDate <> "" Then
                RetString = RetString & " and (tdate >= " & GetDateForQuerying(PropFromDate) & " and tdate <= " & GetDateForQuerying(PropToDate) & ")"
            ElseIf (PropFromDate <> "") And PropToDate = "" Then
                RetString = RetString & " and tdate = " & GetDateForQuerying(PropFromDate) & " "
            ElseIf (PropFromDate = "") And PropToDate <> "" Then
                RetString = RetString & " and tdate = " & GetDateForQuerying(PropToDate) & ""
            End If
            If PropSuppCode <> "" Then
                RetString = RetString & " and DistCode = " & PropSuppCode & ""
            End If
            If PropManufactCode <> "" Then
                RetString = RetString & " and mih_item_mfr_code = " & PropManufactCode & ""
            End If
            If PropCatCode <> "" Then
                ' The condition is lowercased and each "mih_category_" is renamed so the same test
                ' also runs on the history columns, e.g. "mih_category_1 = 5" becomes
                ' "(mih_category_1 = 5 or cat1 = 5)".
                TempMulticat = PropCatCode.ToLower
                TempMulticat = TempMulticat.Replace("mih_category_", "cat")
                RetString = RetString & " and (" & PropCatCode & " or " & TempMulticat & ") "
            End If
            RetString1 = ""
            ' Only a specific location adds the location column. With "0" an empty column name is
            ' passed, along with PropLocid itself.
            If PropLocid <> "0" Then
                RetString1 = MultiCompanyfilter("compid", PropCompid, "diviid", PropDiviid, "locaid", PropLocid)
            Else
                RetString1 = MultiCompanyfilter("compid", PropCompid, "diviid", PropDiviid, "", PropLocid)
            End If
            If Trim(RetString1) <> "" Then
                RetString1 = " and (" & RetString1 & ")"
            End If
            RetString = RetString & RetString1
            ' The unique-barcode history is ordered by transaction date; the other branch orders
            ' by mss_id.
            Return RetString & " Order by tdate"
        Else
            RetString = "SELECT mss_tran_date as Date,mss_ref_no as [Ref No],Description as [Type],tran_name as [Name],mss_pur_Rate [Purchase Rate],mss_selling as [Selling Rate],Qty as Quantity," & _
                        "mss_invoice as [Invoice No],mss_itemcode as [Item Code],mih_item_name as [Item Name],SmanName as [Sales Man]," & _
                        "mmm_mfr_name as Manufacturer,mc_name as Company,md_name as Division,ml_name as Location " & _
                        "FROM VU_ITEMTRANHISTORY where mid_invtype = " & PropInvType
            ' A custom barcode matches on the row id rather than the item code, and takes priority
            ' over PropItemCode when both are set.
            If PropBarCode <> "" And PropBarType = "CUSTOMBAR" Then
                RetString = RetString & " and mss_item_rowid=" & PropRowID & ""
            ElseIf PropItemCode <> "" Then
                RetString = RetString & " and mss_itemcode=" & PropItemCode & ""
            End If
            If PropFromDate <> "" And PropToDate <> "" Then
                RetString = RetString & " and (mss_tran_date >= " & GetDateForQuerying(PropFromDate) & " and mss_tran_date <= " & GetDateForQuerying(PropToDate) & ")"
            ElseIf (PropFromDate <> "") And PropToDate = "" Then
                RetString = RetString & " and mss_tran_date = " & GetDateForQuerying(PropFromDate) & " "
            ElseIf (PropFromDate = "") And PropToDate <> "" Then
                RetString = RetString & " and mss_tran_date = " & GetDateForQuerying(PropToDate) & ""
            End If
            If PropSuppCode <> "" Then
                RetString = RetString & " and DistCode = " & PropSuppCode & ""
            End If
            If PropManufactCode <> "" Then
                RetString = RetString & " and mih_item_mfr_code = " & PropManufactCode & ""
            End If
            If PropCatCode <> "" Then
                TempMulticat = PropCatCode.ToLower
                ' Same rewrite as the unique-barcode branch but to the mss_cat prefix, e.g.
                ' "mih_category_2 = 7" becomes "(mih_category_2 = 7 or mss_cat2 = 7)".
                TempMulticat = TempMulticat.Replace("mih_category_", "mss_cat")
                RetString = RetString & " and (" & PropCatCode & " or " & TempMulticat & ") "
            End If
            RetString1 = ""
            ' Same location rule as above, using the mss_ column names of the history view.
            If PropLocid <> "0" Then
                RetString1 = MultiCompanyfilter("mss_compid", PropCompid, "mss_diviid", PropDiviid, "mss_locaid", PropLocid)
            Else
                RetString1 = MultiCompanyfilter("mss_compid", PropCompid, "mss_diviid", PropDiviid, "", PropLocid)
            End If
            If Trim(RetString1) <> "" Then
                RetString1 = " and (" & RetString1 & ")"
            End If
            RetString = RetString & RetString1
            Return RetString & " Order by mss_id"
        End If
    End Function
    ''' <summary>
    ''' Expects text shaped dd/mm/yyyy and returns a quoted 'yyyy/mm/dd' literal. Characters 3 and 6
    ''' are skipped whatever they are, and Mid(Input, 7) takes everything from position 7, so any
    ''' trailing time text is carried into the literal.
    ''' </summary>
    Function GetDateForQuerying(ByVal Input) As String
        Dim RetString As String
        RetString = "'" & Mid(Input, 7) & "/" & _
                    Mid(Input, 4, 2) & "/" & _
                    Mid(Input, 1, 2) & "'"

        Return RetString
    End Function

End Class
