' Shows a borderless modal form that lists the enabled categories for one department, optionally
' narrowed to a single item, and turns the user's picks into a SQL filter string.
' LoadNewCombinations builds the grid rows and blocks on ShowDialog. Inside the form, Enter on a
' row opens a ClsLOV picker whose result fills that row's Select and CatCode cells, and Delete
' clears them. Ok then joins every filled row into CatCodeselected, which the caller reads after
' LoadNewCombinations returns. The grid's column order matters, because the key handler reads the
' internal name by index 2.
#Region " Imports are Here "
Imports Infragistics.Win.Misc
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Text.RegularExpressions
#End Region

Public Class ClsCategoryBuilder

#Region " Declaration Of Varables are Here "


    Private compid As String
    Private diviid As String
    Private locid As String
    Private DeptID As Int16
    Private ItemCode As Integer
    Private Mode As String
    Private ShowCatForSelectedItem As Boolean
    Private CatPrefix As String
    ''' <summary>
    ''' After Ok this holds the built filter, or stays as it was if the form is closed by Cancel or
    ''' Escape.
    ''' </summary>
    Public CatCodeselected As String
    Private IsMultiSelect As Boolean
    Private CatlastSelIndex As Int16

    ''' <summary>
    ''' Row i holds an internal category name in column 0 and its display name in column 1; only the
    ''' first TotCategoryEnabled rows are filled.
    ''' </summary>
    Private CategoryHeader(,) As String
    Private TotCategoryEnabled As Int16
#End Region


#Region " Controls used are here "

    Private WithEvents FrmCat As New Form
    Private WithEvents grdCat As New UltraGrid
    Private WithEvents UDSHdr As UltraDataSource
#End Region

    Public Sub New(ByVal companyid As String, ByVal DivisionID As String, ByVal LocationID As String, ByVal DepartId As Int16, ByVal Icode As Integer, ByVal ModetoSet As String, ByVal PrefixOfCat As String, ByVal CanMultiselect As Boolean)
        compid = companyid
        diviid = DivisionID
        locid = LocationID
        DeptID = DepartId
        ItemCode = Icode
        ' Any nonzero item code turns on item filtering, and a zero code leaves it off.
        If ItemCode Then
            ShowCatForSelectedItem = True
        End If
        Mode = ModetoSet
        CatPrefix = PrefixOfCat
        IsMultiSelect = CanMultiselect


    End Sub

    Friend Sub LoadNewCombinations()

        UDSHdr = New UltraDataSource
        UDSHdr.Band.Columns.Add("Category Name", GetType(String))
        UDSHdr.Band.Columns.Add("Select", GetType(String))
        UDSHdr.Band.Columns.Add("CatAName", GetType(String))
        UDSHdr.Band.Columns.Add("CatCode", GetType(String))

        With con
            Dim tblcat As DataTable = .GetDataTable("Select MCH_CAT_ANAME,MCH_CAT_DISPLAY_NAME from med_category_hdr with (nolock)where mch_type_Code = " & CStr(DeptID) & " and mch_cat_enabled='Y' order by 1 ", Nothing)
            ' Sized for every enabled category, since how many survive the check below is not
            ' known yet.
            ReDim CategoryHeader(tblcat.Rows.Count, 1)
            TotCategoryEnabled = 0
            Dim rowcat As Object
            For Each rowcat In tblcat.Rows
                ' A category is kept only if the matrix table has at least one row for it. In item
                ' mode that row must also belong to ItemCode.
                If con.GetValueFromTbl("Select count(*) from med_category_dtl_matrix with (nolock) where mcdm_cat_aname = '" & Replace(rowcat(0).ToString(), "'", "''") & "' " & IIf(ShowCatForSelectedItem, " and mcdm_item_code = " & CStr(ItemCode), ""), True, Nothing, 30) > 0 Then
                    CategoryHeader(TotCategoryEnabled, 0) = rowcat(0)
                    CategoryHeader(TotCategoryEnabled, 1) = rowcat(1)
                    TotCategoryEnabled = TotCategoryEnabled + 1
                    ' The four values fill Category Name, Select, CatAName and CatCode in that
                    ' order, so picks and codes start out empty.
                    UDSHdr.Rows.Add(True, rowcat(1), "", rowcat(0), "")
                End If
            Next

        End With

        grdCat.Name = "GrdVw"
        AddHandler grdCat.InitializeLayout, AddressOf Grd_InitializeLayout
        grdCat.DataSource = UDSHdr
        grdCat.Dock = DockStyle.Top
        ' Three categories with a 20-pixel header give 3*23 + 40 - 5 = 104 pixels, enough to show
        ' every row without scrolling.
        grdCat.Height = TotCategoryEnabled * 23 + grdCat.DisplayLayout.Bands(0).Header.Height * 2 - 5

        FrmCat.StartPosition = FormStartPosition.CenterParent
        FrmCat.ControlBox = False
        ' Same numbers give a height of 69 + 40 + 60 = 169, which leaves room under the grid for
        ' the buttons.
        FrmCat.Size = New Drawing.Size(500, (TotCategoryEnabled * 23) + (grdCat.DisplayLayout.Bands(0).Header.Height * 2) + 60)
        FrmCat.Text = ""
        FrmCat.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        FrmCat.KeyPreview = True
        FrmCat.TopLevel = True
        FrmCat.ShowInTaskbar = False

        Dim pan1 As New UltraPanel
        pan1.Dock = DockStyle.Fill
        pan1.BorderStyle = UIElementBorderStyle.Solid
        pan1.Name = "pan1"
        pan1.Appearance.BackColor = Color.WhiteSmoke

        Dim btnOk As New UltraButton
        btnOk.Name = "btnOk"
        btnOk.Text = "&Ok"
        btnOk.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        ' Buttons sit below the grid. With three categories they are at y = 3*24 + 51 = 123.
        btnOk.Location = New Point(160, TotCategoryEnabled * 24 + 51)
        btnOk.Size = New Size(90, 30)
        btnOk.Font = New Font("Verdana", 10, FontStyle.Bold)

        Dim btncancel As New UltraButton
        btncancel.Name = "btncancel"
        btncancel.Text = "Can&cel"
        btncancel.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        btncancel.Location = New Point(260, TotCategoryEnabled * 24 + 51)
        btncancel.Size = New Size(90, 30)
        btncancel.Font = New Font("Verdana", 10, FontStyle.Bold)

        pan1.ClientArea.Controls.Add(grdCat)
        pan1.ClientArea.Controls.Add(btnOk)
        pan1.ClientArea.Controls.Add(btncancel)
        FrmCat.Controls.Add(pan1)

        AddHandler btnOk.Click, AddressOf btn_Click
        AddHandler btncancel.Click, AddressOf btn_Click
        AddHandler grdCat.KeyDown, AddressOf modwnd_keydown

        AddHandler FrmCat.Load, AddressOf FrmCat_load
        ' Blocks until Ok, Cancel or Escape closes the form, so CatCodeselected is final once this
        ' returns.
        FrmCat.ShowDialog()
        FrmCat.Dispose()

    End Sub

    ''' <summary>
    ''' Hides the internal name and code columns, so only the display name and the picked names are
    ''' visible.
    ''' </summary>
    Private Sub Grd_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs)
        With DirectCast(sender, UltraGrid)
            FormatGridLayout(DirectCast(sender, UltraGrid), False, True, False, True, False, False, False, True, True, False)
            .DisplayLayout.Bands(0).Columns("CatAName").Hidden = True
            .DisplayLayout.Bands(0).Columns("CatCode").Hidden = True

        End With
    End Sub

    Private Sub btn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With DirectCast(sender, UltraButton)
                ' Buttons are told apart by their Text, so these strings must match the ones set
                ' in LoadNewCombinations.
                If .Text = "&Ok" Then
                    Dim groupr As UltraGridRow
                    CatCodeselected = ""
                    For Each groupr In grdCat.Rows
                        ' A row counts only when it has both picked names and codes. A half-filled
                        ' row is skipped.
                        If groupr.Cells("Select").Text <> "" And groupr.Cells("CatCode").Text <> "" Then

                            If CatCodeselected <> "" Then
                                CatCodeselected = CatCodeselected & " and "
                            End If
                            ' The clause uses the prefix plus the number that ends the internal
                            ' name. Prefix "cat", name "ATTR13" and codes "5,7" give "cat13 in
                            ' (5,7)". Two rows give "(cat13 in (5,7) and cat1 in (2))".
                            CatCodeselected = CatCodeselected & CatPrefix & Regex.Match(groupr.Cells("CatAName").Text, "\d+$").Value & " in (" & groupr.Cells("CatCode").Text & ")"

                        End If
                    Next
                    ' With nothing picked, the message is shown and the form stays open, so the
                    ' user can still pick or cancel.
                    If CatCodeselected = "" Then
                        MsgBox("No category selected")
                        Exit Sub
                    End If
                    ' Wrapping the joined clauses keeps the " and " chain together when a caller
                    ' embeds it in a larger condition.
                    CatCodeselected = "(" & CatCodeselected & ")"
                    FrmCat.Close()

                ElseIf .Text = "Can&cel" Then
                    FrmCat.Close()

                End If
            End With
        Catch ex As Exception

        End Try
    End Sub



    ''' <summary>
    ''' Does nothing unless a cell is active, which is why FrmCat_load activates a cell on open.
    ''' </summary>
    Private Sub modwnd_keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim grid As UltraGrid = CType(sender, UltraGrid)
        If grid.ActiveCell Is Nothing Then
            Exit Sub
        ElseIf e.KeyCode = Keys.Enter Then
            CatlastSelIndex = grid.ActiveRow.Index
            Dim query As String
            ' Cells(2) is CatAName. In item mode only codes mapped to ItemCode in the matrix are
            ' offered, otherwise every code for the category is. Multi-select adds a leading
            ' Select column for the picker.
            If ShowCatForSelectedItem Then
                query = " Select " & IIf(IsMultiSelect, "0 as [Select],", "") _
                      & "  mcd_cat_name as Name,mcd_cat_code as Code from med_category_dtl_matrix with (nolock) inner " _
                      & " join med_category_dtl with (nolock) on mcd_cat_code = mcdm_cat_code" _
                      & " where mcdm_cat_aname='" & Replace(grid.ActiveRow.Cells(2).Text, "'", "''") & "' " & IIf(ShowCatForSelectedItem, " and mcdm_item_code = " & CStr(ItemCode), "")
            Else
                query = " select " & IIf(IsMultiSelect, "0 as [Select],", "") & " mcd_cat_name as Name,mcd_cat_code Code from med_category_dtl with (nolock) where mcd_cat_aname='" _
                                   & Replace(grid.ActiveRow.Cells(2).Text, "'", "''") & "' "

            End If

            Dim clov As New ClsLOV
            clov.ShowLov(query, FormStartPosition.CenterScreen, "", "", IsMultiSelect, "", "")
            If clov.res <> "" Then
                ' Entries in the result are split on one separator and fields on another, with
                ' field 1 the name and field 2 the code. Two entries give, for example, "Red,Blue"
                ' and "5,7".
                Dim TokenRes As String() = Regex.Split(clov.res, "GFT~~GFT")
                Dim Strname As String = ""
                Dim scode As String = ""
                For cat As Int32 = 0 To TokenRes.Length - 1
                    Dim SplitCategory() As String = Regex.Split(TokenRes(cat), "GFT@@GFT")
                    If Strname <> "" Then
                        Strname = Strname & ","
                    End If
                    If scode <> "" Then
                        scode = scode & ","
                    End If

                    Strname = Strname & SplitCategory(1)
                    scode = scode & SplitCategory(2)
                Next
                grid.ActiveRow.Cells("Select").Value = Strname
                grid.ActiveRow.Cells("CatCode").Value = scode
                ' Puts the grid back in edit mode on the same row after the picker closes.
                grid.PerformAction(UltraGridAction.EnterEditMode)
                clov = Nothing
                ' Marks Enter as handled on both paths, so the grid does not also act on it.
                e.Handled = True
            Else
                clov = Nothing
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            If grid.ActiveRow Is Nothing Then Exit Sub
            ' Clearing both cells makes Ok skip this row.
            grid.ActiveRow.Cells("Select").Value = ""
            grid.ActiveRow.Cells("CatCode").Value = ""
        ElseIf e.KeyCode = Keys.Escape Then

            FrmCat.Close()
            FrmCat.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Activates the Select cell of the first row, so Enter works at once without a click.
    ''' </summary>
    Private Sub FrmCat_load(ByVal sender As Object, ByVal e As System.EventArgs)
        If grdCat.Rows.Count > 0 Then
            grdCat.ActiveRow = grdCat.Rows(0)

            grdCat.ActiveCell = grdCat.ActiveRow.Cells(1)
            grdCat.ActiveCell.Activate()
            grdCat.Focus()
        End If
    End Sub
End Class
