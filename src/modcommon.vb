Imports System.Net
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Module modcommon
    ''' <summary>
    ''' Shared connection that `main` creates only after `SetVariables` has filled `DBName`. Every
    ''' query helper in this module goes through it, so none of them can run before `main` has
    ''' assigned it.
    ''' </summary>
    Public Con As classConnection
    Public TransactionObj As Object
    Public DBName As String = ""
    ''' <summary>
    ''' Set from the second command-line argument. `main` uses it to pick the screen (0, -1, -2, 109
    ''' or any other key checked in `CUSTOM_MASTER`). The layout routines also use it as the row key
    ''' in `med_grid_layout`.
    ''' </summary>
    Public MStPk As Integer
    Public MstName As String
    Public MstTblName As String
    Public MstMainCol As String
    Public MstKeyCol As String
    Public VertID As Integer
    Public EditionShortName As String
    Public ProdName As String
    Public Trac_ledger_modification_error As String
    Public username As String
    Public EmpID As Integer
    Public SelQry As String
    Public SelQry1 As String
    ''' <summary>
    ''' `COMPID`, `DIVIID` and `LOCAID` are `Short`. A command-line value outside the Short range,
    ''' such as 40000, fails conversion inside `SetVariables`, which then ends the program.
    ''' </summary>
    Public COMPID As Short
    Public DIVIID As Short
    Public LOCAID As Short
    Public Const ColSeparator = "GFT@@GFT"
    Public Const RowSeparator = "GFT~~GFT"
    Public AccountsDLL As Object = Nothing
    Public IsItServiceUser As Integer
    Public IsGSTupdateTemplate As Boolean
    Public showOnlyApitem As Boolean
    Public Exporter1 As UltraGridExcelExporter
    ''' <summary>
    ''' Returns the local machine's DNS host name.
    ''' </summary>
    Function get_HostName() As String
        Return Dns.GetHostName()
    End Function

    ''' <summary>
    ''' Counts running processes that share this process's name. The count includes the current
    ''' process, so a value above 1 means another copy is already open, and `End` terminates this
    ''' one at once.
    ''' </summary>
    Public Sub CheckForExistingInstance()
        If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MsgBox("Already Matrix Extension screen opened")
            End
        End If
    End Sub
    ''' <summary>
    ''' Order matters here. `SetVariables` must load `DBName`, `ProdName` and `MStPk` from the
    ''' command line before initialisation and connection setup, and `Con` must exist before the
    ''' screen choice because key 109 and the other keys query the database. Any exception is shown
    ''' and logged, and `main` then returns.
    ''' </summary>
    Public Sub main()
        Try
            SetVariables()
            modApplicationPropertyInit_dotNet.InitApplicationPrep(ProdName)
            initializeConnectionObject(ProdName)
            Con = New classConnection(DBName) ' initialize connection 
            ' The single-instance check applies only to screen -1. Every other mode may run
            ' several copies at once.
            If MStPk = -1 Then
                CheckForExistingInstance()
            End If
            ' `MStPk` 0 opens no form, so `main` simply returns.
            If MStPk = 0 Then
            ElseIf MStPk = -1 Then
                frmMatrixExtension.ShowDialog()
            ElseIf MStPk = -2 Then
                frmItemTranHistory.ShowDialog()
            ElseIf MStPk = 109 Then
                ' For key 109 the update form opens only when `SECURITY_CONTROL` in `RSM_CONFIG`
                ' is 0. Any other value shows the block message and ends the process.
                If Con.GetValueFromTbl("select SECURITY_CONTROL from RSM_CONFIG", True, Nothing, 30) = 0 Then
                    frmUpdate.ShowDialog()
                Else
                    MsgBox("Bulk update tool has been blocked since centralized security is configured in HQ for this outlet. ", MsgBoxStyle.Information)
                    End
                End If
            Else
                ' Any other key needs its `CUSTOM_MASTER` row to have `MST_ALLOW_BULKUPDATE` = 1.
                ' For example, `MStPk` 250 with a flag of 0 shows the block message and ends.
                If Con.GetValueFromTbl("SELECT MST_ALLOW_BULKUPDATE  FROM CUSTOM_MASTER   WHERE MST_PK = " & MStPk & "", True, Nothing, 30) = 1 Then
                    frmUpdate.ShowDialog()
                Else
                    MsgBox("Bulk update tool has been blocked since it was integrated with NetTrade. ", MsgBoxStyle.Information)
                    End
                End If
            End If
        Catch ex As Exception
            MsgBox("Loading failed." & vbCrLf & ex.Message, MsgBoxStyle.Critical, objAP.pAPP_CompanyName)
            WriteErrorLog(ex.Message, True, "modCommon", "sub main", False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Applies one fixed look to a grid. Only `IsFilter` is required; the other flags default so
    ''' that a bare call gives headers, scrollbars, fitted columns, editing, cell selection and
    ''' alternate row colours, with no row numbers or group-by box.
    ''' </summary>
    Public Sub FormatGridLayout(ByVal grd As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal IsFilter As Boolean, Optional ByVal Isheader As Boolean = True, Optional ByVal ScrollBars As Boolean = True, Optional ByVal AdjustColwidth As Boolean = True, Optional ByVal CanbeEdited As Boolean = True, Optional ByVal IsAutoRowNo As Boolean = False, Optional ByVal GroupbyBox As Boolean = False, Optional ByVal CellSelect As Boolean = True, Optional ByVal IsAlternateRowColor As Boolean = True, Optional ByVal IsColumnChooser As Boolean = False)
        ' `Reset` discards all earlier layout settings, including band overrides and any layout
        ' loaded from XML. It must therefore run before every setting below, and calling it after
        ' `LoadLayout` would undo the loaded layout.
        grd.DisplayLayout.Reset()
        grd.UseOsThemes = Infragistics.Win.DefaultableBoolean.False
        ' An empty `ContextMenu` replaces whatever menu the grid had, so right-clicking shows
        ' nothing.
        grd.ContextMenu = New ContextMenu
        grd.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        grd.DisplayLayout.Appearance.BackColor = Color.White
        If GroupbyBox Then
            grd.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
            grd.DisplayLayout.GroupByBox.Style = Infragistics.Win.UltraWinGrid.GroupByBoxStyle.Compact
            grd.DisplayLayout.GroupByBox.Appearance.BackColor = Color.WhiteSmoke
            grd.DisplayLayout.GroupByBox.PromptAppearance.BackColor = Color.Transparent
            grd.DisplayLayout.GroupByBox.PromptAppearance.ForeColor = Color.Black
            grd.DisplayLayout.GroupByBox.PromptAppearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.True
            grd.DisplayLayout.GroupByBox.PromptAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        End If
        With grd.DisplayLayout
            .CaptionVisible = Infragistics.Win.DefaultableBoolean.False
            If ScrollBars Then
                .Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Both
                .ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
                .ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
                ' Limiting the grid to one row and one column scroll region stops users from
                ' splitting the grid into panes.
                .MaxRowScrollRegions = 1
                .MaxColScrollRegions = 1
            Else
                .Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.None
            End If

            ' `ResizeAllColumns` stretches or shrinks every column to fill the grid width.
            ' `ExtendLastColumn` keeps the set widths and widens only the last column.
            If AdjustColwidth = True Then
                .AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
            Else
                .AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            End If
            .Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFree
            If CellSelect Then
                .Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
            Else
                .Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
            End If
            ' Only band 0 is styled because `ViewStyle` was set to `SingleBand` above.
            If Isheader = True Then
                .Bands(0).ColHeadersVisible = True
                .Bands(0).Override.WrapHeaderText = Infragistics.Win.DefaultableBoolean.False
                .Bands(0).ColHeaderLines = 2
                .Bands(0).Override.HeaderAppearance.FontData.SizeInPoints = 9
                .Bands(0).Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
                .Bands(0).Override.HeaderAppearance.BackColor = Color.CornflowerBlue
                .Bands(0).Override.HeaderAppearance.ForeColor = Color.White
                .Bands(0).Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                .Bands(0).Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
            Else
                .Bands(0).ColHeadersVisible = False
            End If
            If IsFilter Then
                .Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.HeaderIcons
                ' Turning filtering on also turns off row deletion. When `IsFilter` is False,
                ' `AllowDelete` stays at the default left by `Reset`.
                .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .Override.FilterClearButtonAppearance.BackColor = Color.CornflowerBlue
                .Override.FilterClearButtonAppearance.ForeColor = Color.White
            End If

            ' Row numbers appear in the row selectors, using the row index. The column chooser
            ' button appears in the selector header only when both `IsAutoRowNo` and
            ' `IsColumnChooser` are True.
            If IsAutoRowNo Then
                If IsColumnChooser Then
                    .Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                Else
                    .Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                End If
                .Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
                .Override.RowSelectorHeaderAppearance.BackColor = Color.CornflowerBlue
                .Override.RowSelectorAppearance.BackColor = Color.CornflowerBlue
                .Override.RowSelectorAppearance.ForeColor = Color.White
                .Override.RowSelectorAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                .Override.RowSelectorAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            Else
                .Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            End If


            .Bands(0).Override.RowAppearance.BackColor = Color.White
            .Bands(0).Override.RowAppearance.ForeColor = Color.Black
            .Bands(0).Override.RowAppearance.BorderColor = Color.LightGray
            .Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
            .Bands(0).Override.CellAppearance.FontData.SizeInPoints = 9
            .Bands(0).Override.CellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
            .Bands(0).Override.FilterCellAppearance.BackColor = Color.White
            .Bands(0).Override.FilterCellAppearance.ForeColor = Color.Brown

            .Override.ActiveRowAppearance.BackColor = Color.WhiteSmoke
            .Override.ActiveRowAppearance.ForeColor = Color.Black
            .Override.ActiveRowCellAppearance.FontData.Name = "Verdana"
            .Override.ActiveRowCellAppearance.FontData.SizeInPoints = 9
            .Override.ActiveRowCellAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .Override.ActiveCellAppearance.BackColor = Color.Brown
            .Override.ActiveCellAppearance.ForeColor = Color.White
            If IsAlternateRowColor Then
                .Override.RowAlternateAppearance.BackColor = Color.WhiteSmoke
            Else
                .Override.RowAlternateAppearance.BackColor = Color.White
            End If

            ' Only False changes anything here. True leaves `AllowUpdate` at the default left by
            ' `Reset`.
            If CanbeEdited = False Then
                .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            End If

        End With

    End Sub
    ''' <summary>
    ''' Builds a SQL WHERE fragment from up to three column/value pairs. A pair counts only when its
    ''' column name is not blank and its value is not 0, and it becomes "(col=value or col=0)", so
    ''' rows holding 0 match every value. The function has no declared return type and returns ""
    ''' when no pair counts. Example: ("mid_compid",5,"",0,"mid_locaid",3) returns "(mid_compid=5 or
    ''' mid_compid=0) and (mid_locaid=3 or mid_locaid=0)".
    ''' </summary>
    Public Function MultiCompanyfilter(ByVal comp As String, ByVal compvalue As Integer, ByVal divi As String, ByVal divivalue As Integer, ByVal loca As String, ByVal locavalue As Integer)
        Dim strfilter1 As String = ""
        Dim strfilter2 As String = ""
        Dim strfilter3 As String = ""
        If Trim(comp) <> "" And compvalue <> 0 Then
            strfilter1 = "(" & comp & "=" & compvalue & " or " & comp & "=0)"
        End If
        If Trim(divi) <> "" And divivalue <> 0 Then
            strfilter2 = "(" & divi & "=" & divivalue & " or " & divi & "=0)"
        End If
        If Trim(loca) <> "" And locavalue <> 0 Then
            strfilter3 = "(" & loca & "=" & locavalue & " or " & loca & "=0)"
        End If

        MultiCompanyfilter = strfilter1
        ' " and " is added only when an earlier fragment exists, so the result never starts with
        ' "and".
        MultiCompanyfilter = MultiCompanyfilter & IIf(Trim(strfilter1) <> "" And Trim(strfilter2) <> "", " and " & strfilter2, strfilter2)
        ' The location fragment gets " and " when either the company or the division fragment is
        ' present.
        MultiCompanyfilter = MultiCompanyfilter & IIf(((Trim(strfilter1) <> "") Or (Trim(strfilter2) <> "")) And (Trim(strfilter3) <> ""), " and " & strfilter3, strfilter3)

    End Function
#Region "barcode scan function"
    ''' <summary>
    ''' Copies only the first row into a hashtable keyed by column name and adds a "Type" entry
    ''' holding the source tag. An empty table returns an empty hashtable with no "Type" key. A
    ''' column already named "Type" would make `Add` throw on the duplicate key.
    ''' </summary>
    Public Function WriteToHash(ByVal Table As DataTable, ByVal BarcodeType As String) As Hashtable
        Dim Hash As New Hashtable
        Dim colCount As Integer
        If Table.Rows.Count > 0 Then
            For colCount = 0 To Table.Columns.Count - 1
                Hash.Add(Table.Columns(colCount).ToString, Table.Rows(0)(colCount))
            Next
            Hash.Add("Type", BarcodeType)
        End If
        Return Hash
    End Function

    ''' <summary>
    ''' Looks the barcode up in a fixed order and returns at the first hit: unique barcodes, custom
    ''' barcodes, serial numbers, header EAN, extra EAN table, matrix EAN, then item code, alias or
    ''' short name. The "Type" entry tells the caller which source matched. The Company, Division
    ''' and Location IDs arrive as strings and are converted to the Integer parameters of
    ''' `MultiCompanyfilter`, so "0" means no filter.
    ''' </summary>
    Public Function Barcode_Scanning(ByVal Barcode As String, Optional ByVal CompID As String = "0", Optional ByVal DiviID As String = "0", Optional ByVal LocaID As String = "0") As Hashtable
        Dim QUERY As String
        Dim DT As DataTable
        Dim filterstring As String = MultiCompanyfilter("mid_compid", CompID, "mid_diviid", DiviID, "mid_locaid", LocaID)

        ' Quotes are doubled so the barcode can sit inside the SQL string literals below.
        Barcode = Replace(Barcode, "'", "''")
        ' Parentheses keep the OR/AND groups of the filter together when it is appended with
        ' "and".
        If filterstring <> "" Then
            filterstring = " (" & filterstring & ") "
        End If
        '   Unique bacode screen 
        If Con.GetValueFromTbl("Select COUNT(MID_ROW_ID) FROM MED_ITEM_DTL WHERE MID_BARCODEVALUE ='U'", True, Nothing, 30) > 0 Then
            ' This branch runs only when at least one item detail row has the barcode value 'U'.
            QUERY = "select mub_row_id as ROWID,mub_item_code as CODE,mub_status as STATUS,mub_selling as SellRate from med_unique_barcode with (nolock) " & _
                                 " inner join med_item_dtl on mub_row_id = mid_row_id " & _
                                " where mub_barcodevalue = '" & Barcode & "'" & IIf(filterstring.Trim <> "", " and " & filterstring, "")
            DT = Con.GetDataTable(QUERY, Nothing)
            If DT.Rows.Count > 0 Then
                Return WriteToHash(DT, "U")
            End If
        End If
        ' search on new bacode screen 
        If Con.GetValueFromTbl("Select msqm_tran_slno from med_seq_mast with (nolock) where msqm_tran_type = 'BCUST'", True, Nothing, 30) <> "" Then
            ' This branch runs only when a 'BCUST' sequence row has a non-empty serial. It skips
            ' rows marked 'u', which belong to the unique-barcode search above.
            QUERY = "Select mid_row_id as ROWID,mid_item_code as CODE,mid_bal_stock AS STOCK,mid_mrp as SellRate from med_item_dtl with (nolock) where mid_barcodevalue <>'u' and mid_barcodevalue ='" & Barcode & "'" & IIf(filterstring.Trim <> "", " And " & filterstring, "")
            DT = Con.GetDataTable(QUERY, Nothing)
            If DT.Rows.Count > 0 Then
                Return WriteToHash(DT, "CUSTOMBAR")
            End If
        End If
        ' search on IMEI serial nos
        If Con.GetValueFromTbl("Select count(mih_item_code) from med_item_hdr with (nolock) where mih_prodtype=2", True, Nothing, 30) > 0 Then
            ' Serial-number lookup runs only when some item header has `mih_prodtype` 2.
            QUERY = "select batch_rowid as ROWID,ItemID as CODE,Status as STATUS from serialnoentry with (nolock) " & _
                    "inner join med_item_dtl with (nolock) on mid_row_id = batch_rowid " & _
                    "where serial1 = '" & Barcode & "' " & IIf(filterstring.Trim <> "", " and " & filterstring, "")
            DT = Con.GetDataTable(QUERY, Nothing)
            If DT.Rows.Count > 0 Then
                Return WriteToHash(DT, "SERIAL")
            End If
        End If
        ' The filter is rebuilt with the company column only, because the remaining header queries
        ' filter on `mih_compid`. Division and location no longer restrict the search from here
        ' on.
        filterstring = MultiCompanyfilter("mih_compid", CompID, "", 0, "", 0)
        If filterstring <> "" Then
            filterstring = " (" & filterstring & ") "
        End If
        '   Search on ItemHdr  item hdr eancode
        QUERY = "select mih_item_code as CODE,(mih_item_tot_stock + mih_item_temp_stock) as STOCK,mih_mrp as SellRate  from med_item_hdr with (nolock) where mih_eancode = '" & Barcode & "'" & IIf(filterstring.Trim <> "", " and " & filterstring, "")
        DT = Con.GetDataTable(QUERY, Nothing)
        If DT.Rows.Count > 0 Then
            Return WriteToHash(DT, "ITMHDREAN")
        End If
        ' Search on item eancode
        QUERY = "select MIE_ITEM_CODE as CODE,MIE_RATE as SellRate from MED_ITEM_EANCODE where mie_eancode ='" & Barcode & "'"
        DT = Con.GetDataTable(QUERY, Nothing)
        If DT.Rows.Count > 0 Then
            Return WriteToHash(DT, "MULEAN")
        End If
        QUERY = "select mme_item_code as CODE,MME_CAT1 as C1,MME_CAT2 as C2,MME_CAT3 as C3,MME_CAT4 as C4," & _
                "MME_CAT5 as C5,MME_CAT6 as C6,MME_CAT7 as C7,MME_CAT8 as C8,MME_CAT9 as C9," & _
                "MME_CAT10 as C10 from MED_MATRIX_EXTN with (nolock) where mme_eancode ='" & Barcode & "'"
        DT = Con.GetDataTable(QUERY, Nothing)
        If DT.Rows.Count > 0 Then
            Return WriteToHash(DT, "MATEAN")
        End If
        ' Last fallback: the barcode is compared with the item code cast to varchar, the alias and
        ' the short name, still filtered by company.
        QUERY = "select mih_item_code as CODE,(mih_item_tot_stock + mih_item_temp_stock) as STOCK,mih_mrp as SellRate from med_item_hdr with (nolock) where (cast(mih_item_code as varchar)='" & Barcode & "' or mih_item_alias ='" & Barcode & "' or mih_item_name_short ='" & Barcode & "') " & IIf(filterstring.Trim <> "", " and " & filterstring, "")
        DT = Con.GetDataTable(QUERY, Nothing)
        If DT.Rows.Count > 0 Then
            Return WriteToHash(DT, "ITEM")
        End If
        ' An empty hashtable means nothing matched. Callers can test its `Count`.
        Return New Hashtable
    End Function

#End Region

    ''' <summary>
    ''' Writes the grid layout to a temporary XML file in the assembly's folder, named with the
    ''' current tick count so repeated saves do not collide. It then reads the XML back and stores
    ''' it in `med_grid_layout` under `MStPk`, updating an existing row or inserting a new one, and
    ''' deletes the temporary file.
    ''' </summary>
    Public Sub Save_layout(ByVal Grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal mst_pk As Integer, ByVal screen As String)
        Try
            Dim strpath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
            ' `CodeBase` is a file URI, so `GetDirectoryName` leaves a "file:\" prefix. Stripping
            ' it gives a plain folder path.
            strpath = strpath.Replace("file:\", "")
            Dim fname As String = "Layout" & Now.Ticks
            Grid.DisplayLayout.SaveAsXml(strpath & "\" & fname, Infragistics.Win.UltraWinGrid.PropertyCategories.All)

            If System.IO.File.Exists(strpath & "\" & fname) Then
                Dim sr As New System.IO.StreamReader(strpath & "\" & fname)
                ' Single quotes in the XML are doubled so it can be embedded as a SQL string
                ' literal.
                Dim strxml As String = sr.ReadToEnd.Replace("'", "''")
                sr.Close()
                Dim strsql As String
                If Con.GetValueFromTbl("Select count(*) from med_grid_layout where mgl_mst_pk=" & MStPk, True, Nothing, 30) > 0 Then
                    strsql = "update med_grid_layout set mgl_value ='" & strxml & "' where mgl_mst_pk=" & MStPk & " "
                Else
                    strsql = "insert into med_grid_layout(mgl_mst_pk,mgl_value) values(" & MStPk & ",'" & strxml & "')"
                End If
                ' Uses a much longer timeout than the count query, since the layout XML can be
                ' large.
                Con.ExecuteQry(strsql, True, Nothing, 30000)
            End If
            ' Runs whether or not the file was found. `File.Delete` does not throw when the file
            ' is missing.
            System.IO.File.Delete(strpath & "\" & fname)
        Catch ex As Exception
            MsgBox("Layout save failed" & vbCrLf & ex.Message, MsgBoxStyle.Critical, screen)
            WriteErrorLog(ex.Message, True, "modCommon", "Save_Layout", False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when `ProdName` is "RPOS7". Reads the stored XML for `MStPk`, writes it to a file
    ''' named "Layout" in the assembly folder and loads the grid from that file. An empty stored
    ''' value leaves the grid untouched.
    ''' </summary>
    Public Sub LoadLayout(ByVal Grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal mst_pk As Integer, ByVal screen As String)
        If ProdName = "RPOS7" Then
            Try
                Dim strpath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
                strpath = strpath.Replace("file:\", "")
                Dim strxml As String = Con.GetValueFromTbl("Select mgl_value from med_grid_layout where mgl_mst_pk=" & MStPk, True, Nothing, 30)
                If strxml <> "" Then
                    Dim settingsxml As New System.Xml.XmlDocument
                    ' With no resolver, parsing does not fetch external DTDs or entities
                    ' referenced in the stored XML.
                    settingsxml.XmlResolver = Nothing
                    settingsxml.LoadXml(strxml)
                    ' The file name is fixed, so each load overwrites the file from the previous
                    ' one.
                    settingsxml.Save(strpath & "\Layout")
                    Grid.DisplayLayout.LoadFromXml(strpath & "\Layout", Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                End If
            Catch ex As Exception
                MsgBox("Layout Setting failed " & vbCrLf & ex.Message, MsgBoxStyle.Critical, screen)
                WriteErrorLog(ex.Message, True, "modCommon", "LoadLayout", False, "")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reads eleven positional arguments after the program path; fewer than that stops the program.
    ''' Each value is converted implicitly to its field's type, so a non-numeric `MStPk` or a Short
    ''' field given 40000 throws. The Catch block then logs the error and ends the process. The 11th
    ''' argument must be "True", "False" or a number, where any non-zero number counts as True.
    ''' </summary>
    Public Sub SetVariables()
        Try
            Dim cmdArgs() As String

            cmdArgs = System.Environment.GetCommandLineArgs

            ' The first entry is the program itself, then the 11 arguments.
            If cmdArgs.Length < 12 Then
                MsgBox("Can't Start. Please check arguments!", MsgBoxStyle.Critical)
                End
            End If
            DBName = cmdArgs(1).Trim
            MStPk = cmdArgs(2).Trim
            VertID = cmdArgs(3).Trim
            EditionShortName = cmdArgs(4).Trim
            ProdName = cmdArgs(5).Trim
            EmpID = cmdArgs(6).Trim
            COMPID = cmdArgs(7).Trim
            DIVIID = cmdArgs(8).Trim
            LOCAID = cmdArgs(9).Trim
            IsItServiceUser = cmdArgs(10).Trim
            IsGSTupdateTemplate = cmdArgs(11).Trim
        Catch ex As Exception
            MsgBox("Argument Missing")
            ErrorHandler.WriteErrorLog(ex.Message, True, "modCommon", "getConnString", False, "")
            End
        End Try
    End Sub

#Region "Excel creation"
    ''' <summary>
    ''' Asks for a target file, defaulting to .xls. When the user confirms, it exports the grid
    ''' there with a new exporter that the `Using` block disposes afterwards. Cancelling the dialog
    ''' does nothing.
    ''' </summary>
    Public Sub exportData(ultraGrid As Infragistics.Win.UltraWinGrid.UltraGrid)
        Using excelExporter As New UltraGridExcelExporter()
            Dim saveFileDialog As New SaveFileDialog()
            saveFileDialog.Filter = "EXCEL files (*.xls)|*.xls|All files (*.*)|*.*"
            saveFileDialog.FilterIndex = 1
            saveFileDialog.DefaultExt = ".xls"
            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                excelExporter.Export(ultraGrid, saveFileDialog.FileName)
                ' Opens the exported file with whatever program the system associates with its
                ' extension.
                Process.Start(saveFileDialog.FileName)
            End If
        End Using
    End Sub
#End Region
End Module
