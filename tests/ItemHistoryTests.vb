Imports System.Reflection
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinGrid

' Item Transaction History (MStPk -2) with its pop-ups, the list of values (ClsLOV) and the category
' list (ClsCategoryBuilder), driven as a user does: keys to the focused control, lists answered
' while they are open.
Public Class ItemHistoryTests
    ''' <summary>
    ''' Bus needs these flags to reach the form's non-public instance field ClsBus.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ' ---------------------------------------------------------------- how a user drives it

    ' The screen as main opens it (there modal; here shown so the test goes on), loaded by Activated.
    Private Shared Function Open() As frmItemTranHistory
        ' StartAs(-2) runs before the form is constructed so the screen starts on those values.
        StartTests.StartAs(-2)
        Dim f As New frmItemTranHistory
        f.Show() : Ui.Pump(10)
        ' Activate is raised explicitly after Show and followed by more pumping, so the filters
        ' are filled before a test reads them.
        f.Activate() : Ui.Pump(10)
        Return f
    End Function

    Private Shared Function Bus(f As frmItemTranHistory) As ItemTrans
        ' Reads the non-public field ClsBus by reflection. Every Prop value the tests compare
        ' comes from this object.
        Return CType(GetType(frmItemTranHistory).GetField("ClsBus", Flags).GetValue(f), ItemTrans)
    End Function

    ' The control a key reaches: a grid's editor while a cell is edited, else the grid's view.
    Private Shared Function Target(c As Control) As Control
        ' A control other than a grid receives keys itself. For a grid, a visible text box child
        ' is the cell editor; otherwise the first DataGridView child is used, and First throws
        ' when there is none.
        If Not TypeOf c Is UltraGrid Then Return c
        Dim edit As Control = c.Controls.OfType(Of TextBoxBase)().FirstOrDefault(Function(x) x.Visible)
        Return If(edit, c.Controls.OfType(Of DataGridView)().First())
    End Function

    ' A key pressed on a control; a form with KeyPreview sees it first.
    Friend Shared Sub Press(c As Control, key As Keys)
        Dim t As Control = Target(c)
        Dim e As New KeyEventArgs(key)
        Dim f As Form = t.FindForm()
        ' A KeyPreview form sees the key first, through the same KeyEventArgs, and the target gets
        ' it only if the form left it unhandled. When the target is the form itself it is raised
        ' only once.
        If f IsNot Nothing AndAlso f IsNot t AndAlso f.KeyPreview Then Raise(f, "OnKeyDown", e)
        ' IsDisposed is checked because the form's handler may already have closed the window that
        ' owns the target.
        If Not e.Handled AndAlso Not t.IsDisposed Then Raise(t, "OnKeyDown", e)
        ' What the list box itself does with an arrow key.
        If Not e.Handled AndAlso TypeOf t Is ListBox AndAlso (key = Keys.Down OrElse key = Keys.Up) Then
            Dim l = CType(t, ListBox)
            ' The move is clamped to the list: from -1, Down goes to 0; from the last of 3 items
            ' (index 2), Down stays at 2; from 0, Up stays at 0.
            l.SelectedIndex = Math.Max(0, Math.Min(l.Items.Count - 1, l.SelectedIndex + If(key = Keys.Down, 1, -1)))
        End If
        Ui.Pump(2)
    End Sub

    ' Characters typed on a control (a text box takes those no handler took).
    Friend Shared Sub Type(c As Control, text As String)
        For Each ch As Char In text
            ' The target is looked up again for each character, so once a character starts a cell
            ' edit, the next ones go to the editor.
            Dim t As Control = Target(c)
            Dim e As New KeyPressEventArgs(ch)
            Raise(t, "OnKeyPress", e)
            ' No form preview and no ChrW(0) check here: an unhandled character is inserted as it
            ' is, replacing the selection.
            If Not e.Handled AndAlso TypeOf t Is TextBoxBase Then CType(t, TextBoxBase).SelectedText = ch
        Next
        Ui.Pump(2)
    End Sub

    ' Does act on the next modal window that isIt recognises, once it is open (from a timer, as the
    ' program waits in ShowDialog). A failure closes the window and is rethrown by Failed.
    Private Shared Failure As Exception
    Friend Shared Sub OnShown(isIt As Func(Of Form, Boolean), act As Action(Of Form))
        ' A 100 ms timer is used because the act has to run while the code under test waits in
        ' ShowDialog, and that dialog's message loop fires the Tick.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Takes the first visible open form that isIt accepts. Until one
                               ' appears, each tick returns and waits for the next.
                               Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso isIt(x))
                               If f Is Nothing Then Return
                               ' The timer is stopped and disposed before act runs, so act runs
                               ' once even if it opens further windows or pumps messages.
                               t.Stop() : t.Dispose()
                               Try
                                   act(f)
                               Catch ex As Exception
                                   ' An exception cannot leave a Tick and reach the test, so it is
                                   ' kept in the shared Failure field and the window is closed to
                                   ' end the ShowDialog. Failed rethrows it, so each OnShown needs
                                   ' a Failed after the call that opens the window.
                                   Failure = ex : f.Close()
                               End Try
                           End Sub
        t.Start()
    End Sub

    Friend Shared Sub OnLov(act As Action(Of Form))
        ' A list of values is recognised by its GrdMain control.
        OnShown(Function(f) f.Controls.ContainsKey("GrdMain"), act)
    End Sub

    Private Shared Sub Failed()
        Dim ex As Exception = Failure
        ' Failure is cleared before it is thrown, so a failure is reported once and does not carry
        ' over into a later test. The original exception becomes the InnerException.
        Failure = Nothing
        If ex IsNot Nothing Then Throw New Exception("In a pop-up: " & ex.Message, ex)
    End Sub

    ' Types a prefix in the list's filter box, goes down to a row and takes it with Enter.
    Friend Shared Sub Pick(lov As Form, prefix As String, Optional downs As Integer = 1)
        ' With downs at its default of 1, the prefix is typed into TxtFilter, Down moves once from
        ' there and Enter takes the row reached.
        Dim box As Control = lov.Controls("TxtFilter")
        Type(box, prefix)
        For i As Integer = 1 To downs
            Press(box, Keys.Down)
        Next
        Press(box, Keys.Enter)
    End Sub

    Private Shared Function LovGrid(lov As Form) As UltraGrid
        ' The cast fails if GrdMain is not an UltraGrid; OnLov matches on the control's name only.
        Return CType(lov.Controls("GrdMain"), UltraGrid)
    End Function

    ' Acts on the category list's grid once the list is open, then presses Ok.
    Private Shared Sub OnCategories(act As Action(Of UltraGrid))
        ' The category list is recognised by its pan1 control. GrdVw and btnOk are searched for
        ' recursively because they are nested inside it.
        OnShown(Function(x) x.Controls.ContainsKey("pan1"),
                Sub(cat)
                    act(CType(cat.Controls.Find("GrdVw", True)(0), UltraGrid))
                    ' Ok is pressed only after act, so whatever act chose is what the list
                    ' returns.
                    CType(cat.Controls.Find("btnOk", True)(0), UltraButton).PerformClick()
                End Sub)
    End Sub

    ' Picks a row of the list that Enter opens on a filter row.
    Private Shared Sub Choose(f As frmItemTranHistory, row As Integer, prefix As String, Optional downs As Integer = 1)
        ' OnLov is armed before Enter, because Enter opens the list modally and returns only after
        ' Pick has closed it. Failed then raises any failure inside the pick.
        f.GrdHdr.ActiveRow = f.GrdHdr.Rows(row)
        OnLov(Sub(l) Pick(l, prefix, downs))
        Press(f.GrdHdr, Keys.Enter)
        Failed()
    End Sub

    Private Shared Function Hdr(f As frmItemTranHistory, row As Integer) As String
        ' Column 1 of a filter row holds its value and column 0 its caption.
        Return f.GrdHdr.Rows(row).Cells(1).Text
    End Function

    Private Shared Function Shown(f As frmItemTranHistory) As List(Of UltraGridRow)
        ' Counts only rows that pass the grid's filters, leaving out group-by rows.
        Return f.grdDetails.Rows.GetFilteredInNonGroupByRows().ToList()
    End Function

    Private Shared Function Codes(f As frmItemTranHistory) As String
        ' Distinct keeps first-seen order, so 120,121,130,122 gives each code once, in the order
        ' its first row appears.
        Return String.Join(",", Shown(f).Select(Function(r) r.Cells("Item Code").Text).Distinct())
    End Function

    ' Types into the active filter row's cell and presses Enter.
    Private Shared Sub Enter(f As frmItemTranHistory, row As Integer, text As String)
        f.GrdHdr.ActiveRow = f.GrdHdr.Rows(row)
        ' The value cell is made active so the typed characters go into it. Enter then commits the
        ' value and runs whatever the row does with it, such as loading a barcode's history.
        f.GrdHdr.ActiveCell = f.GrdHdr.ActiveRow.Cells(1)
        Type(f.GrdHdr, text)
        Press(f.GrdHdr, Keys.Enter)
    End Sub

    ' ---------------------------------------------------------------- 1. start

    <Fact>
    Public Sub StartShowsTheDefaultsOfTheArguments()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Filter rows 0 to 3 hold the company, division, location and department
                   ' defaults.
                   Assert.Equal({"Sunrise Retail Pvt Ltd", "Retail", "<All Locations>", "General Store"}, {Hdr(f, 0), Hdr(f, 1), Hdr(f, 2), Hdr(f, 3)})
                   Assert.Equal("1", Bus(f).PropCompid)
                   Assert.False(f.GrdHdr.Rows(3).Hidden)
                   ' After the load, the active row is the barcode or item row, whose caption is
                   ' Barcode/Item Name.
                   Assert.Equal("Barcode/Item Name", f.GrdHdr.ActiveRow.Cells(0).Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub DepartmentRowIsHiddenWhenOnlyOneDepartmentIsActive()
        Ui.Run(Sub()
                   StartTests.StartAs(-2)
                   ' With department 2 inactive only one stays active, so row 3 hides and
                   ' department 1 is taken. Finally makes department 2 active again.
                   Con.ExecuteQry("update med_type_master set mtm_type_active = 'N' where mtm_type_code = 2")
                   Try
                       Dim f = Open()
                       Assert.True(f.GrdHdr.Rows(3).Hidden)
                       Assert.Equal(1, Bus(f).PropDepartment)
                   Finally
                       Con.ExecuteQry("update med_type_master set mtm_type_active = 'Y' where mtm_type_code = 2")
                   End Try
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- 2. filters from their lists

    <Fact>
    Public Sub CompanyResetsDivisionAndLocationWhoseListsFollowIt()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Choosing company 2 resets division and location to their All entries and
                   ' their codes to "0".
                   Choose(f, 0, "2")
                   Assert.Equal({"Harbour Traders", "<All Division>", "<All Location>"}, {Hdr(f, 0), Hdr(f, 1), Hdr(f, 2)})
                   Assert.Equal({"2", "0", "0"}, {Bus(f).PropCompid, Bus(f).PropDiviid, Bus(f).PropLocid})
                   Dim divisions As Integer
                   f.GrdHdr.ActiveRow = f.GrdHdr.Rows(1)
                   OnLov(Sub(l)
                             divisions = LovGrid(l).Rows.Count
                             Pick(l, "3")
                         End Sub)
                   ' F2 on the division row opens its list as Enter does. The list holds the 2
                   ' divisions of company 2.
                   Press(f.GrdHdr, Keys.F2)
                   Failed()
                   Assert.Equal(2, divisions)
                   Assert.Equal({"Harbour Retail", "3"}, {Hdr(f, 1), Bus(f).PropDiviid})
                   Choose(f, 2, "3")
                   Assert.Equal({"Harbour Store", "3"}, {Hdr(f, 2), Bus(f).PropLocid})
                   ' Footwear is department 2.
                   Choose(f, 3, "F")
                   Assert.Equal("Footwear", Hdr(f, 3))
                   Assert.Equal(2, Bus(f).PropDepartment)
               End Sub)
    End Sub

    <Fact>
    Public Sub DistributorManufacturerAndItemFilterTheHistoryAndDeleteClearsOne()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Rows 6 and 7 are distributor and manufacturer: Global Imports has code 3, and
                   ' Urban Wear has code 4.
                   Choose(f, 6, "Global")
                   Choose(f, 7, "Urban")
                   Assert.Equal({"Global Imports", "Urban Wear"}, {Hdr(f, 6), Hdr(f, 7)})
                   Assert.Equal({"3", "4"}, {Bus(f).PropSuppCode, Bus(f).PropManufactCode})
                   f.btnLoad.PerformClick() : Ui.Pump()
                   ' Four items have movements from both, listed in order of their first rows.
                   Assert.Equal("120,121,130,122", Codes(f))
                   ' The item list (its product type column hidden) loads the item's history at once.
                   Choose(f, 4, "120")
                   Assert.Equal("Classic T-Shirt", Hdr(f, 4))
                   ' Choosing item 120 shows its three movements without pressing Load.
                   Assert.Equal(3, Shown(f).Count)
                   f.GrdHdr.ActiveRow = f.GrdHdr.Rows(6)
                   f.GrdHdr.ActiveCell = f.GrdHdr.ActiveRow.Cells(1)
                   ' Delete on the distributor's value cell clears both its text and its code.
                   ' Loading again, without that filter, gives five rows.
                   Press(f.GrdHdr, Keys.Delete)
                   Assert.Equal({"", ""}, {Hdr(f, 6), Bus(f).PropSuppCode})
                   f.btnLoad.PerformClick() : Ui.Pump()
                   Assert.Equal(5, Shown(f).Count)
               End Sub)
    End Sub

    ' Without an item every category is listed; with one (its code above 32767 here) those of the item.
    <Fact>
    Public Sub CategoryListTakesSeveralValuesOfACategory()
        Ui.Run(Sub()
                   Dim f = Open()
                   Dim listed As New List(Of String)
                   ' Opens the category list from row 5 and records the category names it lists.
                   ' In the active category row's Enter, it chooses Brand values in a second list
                   ' that opens while the category list is still open, so the two OnShown timers
                   ' are nested.
                   Dim chooseBrands = Sub()
                                          f.GrdHdr.ActiveRow = f.GrdHdr.Rows(5)
                                          listed.Clear()
                                          OnCategories(Sub(grd)
                                                      listed.AddRange(grd.Rows.Cast(Of UltraGridRow).Select(Function(r) r.Cells(0).Text))
                                                      ' Brand: the first value and the one two rows down (or the last) marked with Space.
                                                      OnLov(Sub(l)
                                                                Dim box = l.Controls("TxtFilter")
                                                                Press(box, Keys.Space)
                                                                ' Space marks the current row. Two Downs and a
                                                                ' second Space then mark another, which gives codes
                                                                ' 101 and 103 in the first run.
                                                                Press(box, Keys.Down) : Press(box, Keys.Down) : Press(box, Keys.Space)
                                                                Press(box, Keys.Enter)
                                                            End Sub)
                                                      Press(grd, Keys.Enter)
                                                  End Sub)
                                          Press(f.GrdHdr, Keys.Enter)
                                          Failed()
                                      End Sub
                   chooseBrands()
                   Assert.Equal({"Brand", "Colour", "Size"}, listed)
                   Assert.Equal("<Multi Selection>", Hdr(f, 5))
                   ' Several values give <Multi Selection> and an IN condition on mih_category_1.
                   Assert.Equal("(mih_category_1 in (101,103))", Bus(f).PropCatCode)
                   f.btnLoad.PerformClick() : Ui.Pump()
                   ' The codes are sorted as strings so the comparison does not depend on row
                   ' order.
                   Assert.Equal("101,103,104,106,120", String.Join(",", Codes(f).Split(","c).OrderBy(Function(x) x)))
                   ' Item 500101 gets two matrix rows, Brand values 102 and 103, which are removed
                   ' in Finally. With only two values, the second Down stays on the last, so the
                   ' marks fall on 102 and 103.
                   Con.ExecuteQry("insert into med_category_dtl_matrix (MCDM_ITEM_CODE, MCDM_CAT_ANAME, MCDM_CAT_CODE) values (500101, 'MIH_CATEGORY_1', 102), (500101, 'MIH_CATEGORY_1', 103)")
                   Try
                       ' With an item on row 4, the list shows only that item's categories: just
                       ' Brand.
                       Enter(f, 4, "GIFTWRAP")
                       chooseBrands()
                       Assert.Equal({"Brand"}, listed)
                       Assert.Equal("(mih_category_1 in (102,103))", Bus(f).PropCatCode)
                   Finally
                       Con.ExecuteQry("delete from med_category_dtl_matrix where MCDM_ITEM_CODE = 500101")
                   End Try
               End Sub)
    End Sub

    ' Twelve categories with matrix rows are listed; the tenth keeps both digits of its column.
    <Fact>
    Public Sub CategoryListTakesTwelveCategories()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Enumerable.Range(6, 9) yields 6 to 14: nine extra category headers, each
                   ' given a matrix row for item 999 with code 1010.
                   Dim extra = Enumerable.Range(6, 9)
                   Con.ExecuteQry("insert into med_category_hdr values " & String.Join(",", extra.Select(Function(n) $"(1, 'MIH_CATEGORY_{n}', 'Extra {n}', 'Y', {n})")))
                   Con.ExecuteQry("insert into med_category_dtl_matrix values " & String.Join(",", extra.Select(Function(n) $"(999, 'MIH_CATEGORY_{n}', 1010)")))
                   ' Only category 10 gets a detail row, code 1010 named Tenth, so the list for
                   ' Extra 10 has that one value.
                   Con.ExecuteQry("insert into med_category_dtl values (1010, 'Tenth', 'MIH_CATEGORY_10', 1, 'TN')")
                   Try
                       Dim listed As Integer
                       f.GrdHdr.ActiveRow = f.GrdHdr.Rows(5)
                       OnCategories(Sub(grd)
                                   listed = grd.Rows.Count
                                   grd.ActiveRow = grd.Rows.Cast(Of UltraGridRow).First(Function(r) r.Cells(0).Text = "Extra 10")
                                   grd.ActiveCell = grd.ActiveRow.Cells(1)
                                   OnLov(Sub(l)
                                             Press(l.Controls("TxtFilter"), Keys.Space)
                                             Press(l.Controls("TxtFilter"), Keys.Enter)
                                         End Sub)
                                   Press(grd, Keys.Enter)
                               End Sub)
                       Press(f.GrdHdr, Keys.Enter)
                       Failed()
                       Assert.Equal(12, listed)
                       ' The condition names mih_category_10 in full, with both digits kept.
                       Assert.Equal("(mih_category_10 in (1010))", Bus(f).PropCatCode)
                   Finally
                       Con.ExecuteQry("delete from med_category_hdr where MCH_CAT_DISPLAY_NAME like 'Extra%'")
                       Con.ExecuteQry("delete from med_category_dtl_matrix where MCDM_ITEM_CODE = 999")
                       Con.ExecuteQry("delete from med_category_dtl where MCD_CAT_CODE = 1010")
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub CategoryListOkWithoutAValueSaysSoAndCancelKeepsNoFilter()
        Ui.Run(Sub()
                   Dim f = Open()
                   f.GrdHdr.ActiveRow = f.GrdHdr.Rows(5)
                   OnShown(Function(x) x.Controls.ContainsKey("pan1"),
                           Sub(cat)
                               ' Ok with nothing chosen gives the message. After pumping, Cancel
                               ' closes the list, and no filter is kept.
                               CType(cat.Controls.Find("btnOk", True)(0), UltraButton).PerformClick()
                               Ui.Pump(10)
                               CType(cat.Controls.Find("btncancel", True)(0), UltraButton).PerformClick()
                           End Sub)
                   Press(f.GrdHdr, Keys.Enter)
                   Failed()
                   Assert.Contains("No category selected", Ui.Seen)
                   ' Adding "" turns a Nothing PropCatCode into an empty string for the
                   ' comparison.
                   Assert.Equal({"", ""}, {Hdr(f, 5), Bus(f).PropCatCode & ""})
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- 3. barcode

    <Fact>
    Public Sub BarcodeLoadsTheHistoryOfItsItem()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' UW0001 loads its item's two movements at once and records barcode type U.
                   Enter(f, 4, "UW0001")
                   Assert.Equal({"PUR-1005", "SAL-2003"}, Shown(f).Select(Function(r) r.Cells("Ref No").Text))
                   Assert.Equal("U", Bus(f).PropBarType)
               End Sub)
    End Sub

    <Fact>
    Public Sub EveryKindOfBarcodeFindsItsItemAndAnUnknownOneSaysSo()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Each entry is barcode:type:item code:row count. The value cell is emptied
                   ' before each scan so a new barcode is entered each time.
                   For Each scan In {"B120A:CUSTOMBAR:120:2", "350000000000011:SERIAL:105:1", "8901000000028:ITMHDREAN:102:2",
                                     "8901000000201:MULEAN:102:2", "104:ITEM:104:2"}
                       Dim p = scan.Split(":"c)
                       f.GrdHdr.Rows(4).Cells(1).SetValue("", False)
                       Enter(f, 4, p(0))
                       ' Type, codes and count are compared as one string, so a mismatch shows all
                       ' three.
                       Assert.Equal(p(1) & " " & p(2) & " " & p(3), Bus(f).PropBarType & " " & Codes(f) & " " & Shown(f).Count)
                   Next
                   f.GrdHdr.Rows(4).Cells(1).SetValue("", False)
                   Enter(f, 4, "XYZ9")
                   ' An unknown barcode gives a message with the code and leaves the cell empty.
                   Assert.Contains("Barcode not found :XYZ9", Ui.Seen)
                   Assert.Equal("", Hdr(f, 4))
               End Sub)
    End Sub

    ' A matrix EAN gives each of its categories; an item of another company is not found by its alias.
    <Fact>
    Public Sub BarcodeScanGivesTheMatrixCategoriesAndKeepsToTheCompany()
        Ui.Run(Sub()
                   StartTests.StartAs(-2)
                   ' Barcode_Scanning is called directly with company "1". The matrix EAN gives
                   ' type MATEAN and the category codes 101, 201 and 301.
                   Dim h = Barcode_Scanning("8902000001201", "1")
                   Assert.Equal("MATEAN 101 201 301", String.Join(" ", h("Type"), h("C1"), h("C2"), h("C3")))
                   ' With item 130 moved to company 2, alias RS finds nothing for company 1 and
                   ' item 130 for company 2. Finally moves the item back.
                   Con.ExecuteQry("update med_item_hdr set mih_compid = 2 where mih_item_code = 130")
                   Try
                       Assert.Equal(0, Barcode_Scanning("RS", "1").Count)
                       Assert.Equal("130", CStr(Barcode_Scanning("RS", "2")("CODE")))
                   Finally
                       Con.ExecuteQry("update med_item_hdr set mih_compid = 1 where mih_item_code = 130")
                   End Try
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- 4. dates

    <Fact>
    Public Sub FromAndToDatesLimitTheHistory()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Dates are typed day first. From 1 to 31 March 2024 there are four movements,
                   ' shown in this order.
                   Enter(f, 8, "01/03/2024")
                   Enter(f, 9, "31/03/2024")
                   Assert.Equal({"01/03/2024", "31/03/2024"}, {Bus(f).PropFromDate, Bus(f).PropToDate})
                   f.btnLoad.PerformClick() : Ui.Pump()
                   Assert.Equal({"SAL-2004", "SAL-2004", "PRT-4001", "PUR-1008"}, Shown(f).Select(Function(r) r.Cells("Ref No").Text))
               End Sub)
    End Sub

    <Fact>
    Public Sub OneDateAloneIsThatDayAndAnInvalidDateIsNotTaken()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' A from date alone gives four movements.
                   Enter(f, 8, "05/02/2024")
                   f.btnLoad.PerformClick() : Ui.Pump()
                   Assert.Equal(4, Shown(f).Count)
                   ' The from date is cleared in the cell and in the bus object, so the next load
                   ' uses only the to date, and item 121 alone matches.
                   f.GrdHdr.Rows(8).Cells(1).SetValue("", False) : Bus(f).PropFromDate = ""
                   Enter(f, 9, "12/02/2024")
                   f.btnLoad.PerformClick() : Ui.Pump()
                   Assert.Equal("121", Codes(f))
                   ' 31/02/2024 is not a date: the cell stays in edit mode and no from date is
                   ' set.
                   Enter(f, 8, "31/02/2024")
                   Assert.True(f.GrdHdr.ActiveCell.IsInEditMode)
                   Assert.Equal("", Bus(f).PropFromDate)
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- 5. load

    <Fact>
    Public Sub LoadShowsTheMatchingMovementsFormattedWithTheStockOfTheActiveRow()
        Ui.Run(Sub()
                   Dim f = Open()
                   f.btnLoad.PerformClick() : Ui.Pump()
                   Dim rows = Shown(f)
                   ' Company 1 and division 1 of inventory type 1: all but five of the 29 movements.
                   Assert.Equal(24, rows.Count)
                   ' The first row, PUR-1001 of item 101, shows its rates as 1.2 and 2 and its
                   ' quantity as 60, with no trailing zeros.
                   Assert.Equal({"05/01/2024", "PUR-1001", "1.2", "2", "60", "101"},
                                {"Date", "Ref No", "Purchase Rate", "Selling Rate", "Quantity", "Item Code"}.Select(Function(c) rows(0).Cells(c).Text))
                   ' The fourth row's quantity shows with its minus sign, -10.
                   Assert.Equal("-10", rows(3).Cells("Quantity").Text)
                   ' Filter row 10 shows the stock of the active detail row with two decimals:
                   ' 75.00 for the first row and 30.00 once the second is active.
                   Assert.Equal("75.00", Hdr(f, 10))
                   f.grdDetails.ActiveRow = rows(1)
                   Assert.Equal("30.00", Hdr(f, 10))
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadWithNoMatchSaysSoAndKeepsTheGrid()
        Ui.Run(Sub()
                   Dim f = Open()
                   Enter(f, 8, "01/01/2030")
                   f.btnLoad.PerformClick() : Ui.Pump()
                   ' The message ends in 20 spaces. The details grid keeps one blank row rather
                   ' than none.
                   Assert.Contains("No transaction found" & Space(20), Ui.Seen)
                   Assert.Equal("", f.grdDetails.Rows(0).Cells("Item Code").Text)
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- 6. switch, export, clear, filter panel, exit

    <Fact>
    Public Sub InventoryTypeSwitchesWithCtrlShiftF12()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Ctrl+Shift+F12 switches the inventory type between 1 and 2, with an
                   ' upper-case caption for type 2, where PUR-1010 is the only movement.
                   Press(f.GrdHdr, Keys.F12 Or Keys.Control Or Keys.Shift)
                   Assert.Equal({"ITEM TRANSACTION HISTORY", "2"}, {f.Text, Bus(f).PropInvType})
                   f.btnLoad.PerformClick() : Ui.Pump()
                   Assert.Equal({"PUR-1010"}, Shown(f).Select(Function(r) r.Cells("Ref No").Text))
                   Press(f.GrdHdr, Keys.F12 Or Keys.Control Or Keys.Shift)
                   Assert.Equal({"Item Transaction History", "1"}, {f.Text, Bus(f).PropInvType})
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportWritesTheRowsToTheChosenExcelFile()
        Ui.Run(Sub()
                   Dim f = Open()
                   Enter(f, 4, "UW0001")
                   Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "item-history-test.xls")
                   ' The file is deleted first so the workbook read below is the one this export
                   ' writes. The Save As dialog is given this path before the click.
                   IO.File.Delete(file)
                   Ui.AnswerFileDialog("Save As", file)
                   f.btnExport.PerformClick() : Ui.Pump()
                   Failed()
                   Using s = IO.File.OpenRead(file)
                       Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(s).GetSheetAt(0)
                       ' Row 0 holds the headers, with Ref No in column 1, and rows 1 and 2 hold
                       ' the two movements; there is no row 3.
                       Assert.Equal("Ref No", sheet.GetRow(0).GetCell(1).StringCellValue)
                       Assert.Equal({"PUR-1005", "SAL-2003"}, {sheet.GetRow(1).GetCell(1).StringCellValue, sheet.GetRow(2).GetCell(1).StringCellValue})
                       Assert.Null(sheet.GetRow(3))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ClearFilterPanelAndExit()
        Ui.Run(Sub()
                   Dim f = Open()
                   Choose(f, 6, "City")
                   Choose(f, 7, "Urban")
                   Enter(f, 4, "UW0001")
                   f.BtnClear.PerformClick() : Ui.Pump()
                   ' Clear empties the barcode, distributor and manufacturer rows and their codes,
                   ' keeps the company and empties the details.
                   Assert.Equal({"", "", "", "Sunrise Retail Pvt Ltd"}, {Hdr(f, 4), Hdr(f, 6), Hdr(f, 7), Hdr(f, 0)})
                   Assert.Equal({"", "", ""}, {Bus(f).PropBarCode, Bus(f).PropSuppCode, Bus(f).PropManufactCode})
                   Assert.Equal("", f.grdDetails.Rows(0).Cells("Item Code").Text)
                   ' After Clear, row 4 is active again.
                   Assert.Equal(4, f.GrdHdr.ActiveRow.Index)
                   f.BtnFilter.PerformClick() : Ui.Pump()
                   ' The filter button hides the top panel, and the middle panel then sits at 1. A
                   ' second click shows the top panel, and the middle panel sits one pixel below
                   ' it.
                   Assert.False(f.PanTop.Visible)
                   Assert.Equal(1, f.PanMid.Top)
                   f.BtnFilter.PerformClick() : Ui.Pump()
                   Assert.True(f.PanTop.Visible)
                   Assert.Equal(f.PanTop.Height + 1, f.PanMid.Top)
                   f.Btnexit.PerformClick() : Ui.Pump()
                   ' Exit leaves the form no longer visible.
                   Assert.False(f.Visible)
               End Sub)
    End Sub

    ' ---------------------------------------------------------------- 7. the list of values

    Private Const Items As String = "Select mih_item_code as Code,mih_item_name as Name,mih_prodtype from med_item_hdr where mih_mitem_type = 1 and mih_trade_conf <> 'N' and mih_diviid = 1"

    <Fact>
    Public Sub LovRefusesACharacterThatNoRowStartsWith()
        Ui.Run(Sub()
                   StartTests.StartAs(-2)
                   Dim parent As New Form : parent.Show()
                   Dim seen As String = Nothing
                   OnLov(Sub(l)
                             Dim box = l.Controls("TxtFilter")
                             ' Typing 12 leaves the three rows whose codes start with 12.
                             Type(box, "12")
                             ' No code starts with 129: the 9 is refused.
                             Type(box, "9")
                             ' The refused 9 changes neither the text nor the count, so seen reads
                             ' "12 3".
                             seen = box.Text & " " & LovGrid(l).Rows.FilteredInRowCount
                             Press(box, Keys.Escape)
                         End Sub)
                   ' ClsLOV is used on its own here with a plain parent form. ShowLov returns only
                   ' after the list closes, which is why OnLov is armed first.
                   Dim lov As New ClsLOV
                   lov.ShowLov(Items, parent, "Products List", "mih_prodtype")
                   Failed()
                   Assert.Equal("12 3", seen)
               End Sub)
    End Sub

    <Fact>
    Public Sub LovCtrlChoosesTheFilterColumnAndSortsByIt()
        Ui.Run(Sub()
                   StartTests.StartAs(-2)
                   Dim parent As New Form : parent.Show()
                   Dim seen As New List(Of String)
                   OnLov(Sub(l)
                             Dim g = LovGrid(l), box = l.Controls("TxtFilter")
                             ' Ctrl alone opens a visible CheckedListBox that lists Code and Name,
                             ' with Code checked.
                             Press(box, Keys.ControlKey Or Keys.Control)
                             Dim cols = l.Controls.OfType(Of CheckedListBox)().First()
                             seen.Add(String.Join(",", cols.Items.Cast(Of Object)) & " " & cols.Visible & " " & cols.CheckedItems(0).ToString())
                             ' Down then Enter chooses Name: the rows are sorted by it, so a Wrist
                             ' Watch row comes first, and the chooser hides.
                             Press(cols, Keys.Down) : Press(cols, Keys.Enter)
                             seen.Add(g.Rows(0).Cells("Name").Text.StartsWith("Wrist Watch") & " " & cols.Visible)
                             Type(box, "W")
                             ' Typing W now filters on Name and leaves item 106.
                             seen.Add(String.Join(",", g.Rows.GetFilteredInNonGroupByRows().Select(Function(r) r.Cells("Code").Text)))
                             Press(box, Keys.Escape)
                         End Sub)
                   Dim lov As New ClsLOV
                   lov.ShowLov(Items, parent, "Products List", "mih_prodtype")
                   Failed()
                   Assert.Equal({"Code,Name True Code", "True False", "106"}, seen)
                   ' Leaving with Escape leaves res empty.
                   Assert.Equal("", lov.res)
               End Sub)
    End Sub

    <Fact>
    Public Sub LovOfAnEmptyQuerySaysNoRecordsFound()
        Ui.Run(Sub()
                   StartTests.StartAs(-2)
                   Dim lov As New ClsLOV
                   ' A query with 1 = 0 gives no rows. The list gives the message without opening,
                   ' so no OnLov is armed, and res stays Nothing or empty.
                   lov.ShowLov(Items & " and 1 = 0", New Form, "Products List")
                   Assert.Contains("No records found" & Space(20), Ui.Seen)
                   Assert.True(String.IsNullOrEmpty(lov.res))
               End Sub)
    End Sub

    ' With a hidden column ahead of the listed ones, the filter takes the column chosen in the list.
    <Fact>
    Public Sub LovFiltersOnTheChosenColumnPastAHiddenOne()
        Ui.Run(Sub()
                   StartTests.StartAs(-2)
                   Dim seen As String = Nothing
                   OnLov(Sub(l)
                             Dim box = l.Controls("TxtFilter")
                             Press(box, Keys.ControlKey Or Keys.Control)
                             Dim cols = l.Controls.OfType(Of CheckedListBox)().First()
                             Press(cols, Keys.Down) : Press(cols, Keys.Enter)
                             Type(box, "W")
                             seen = box.Text & " " & String.Join(",", LovGrid(l).Rows.GetFilteredInNonGroupByRows().Select(Function(r) r.Cells("Code").Text))
                             Press(box, Keys.Escape)
                         End Sub)
                   Dim lov As New ClsLOV
                   ' Kind, a copy of mih_prodtype, is put first and named among the hidden
                   ' columns. Choosing Name in the chooser must still filter on Name, which gives
                   ' W and 106.
                   lov.ShowLov(Items.Replace("Select ", "Select mih_prodtype as Kind,"), New Form, "Products List", "Kind,mih_prodtype")
                   Failed()
                   Assert.Equal("W 106", seen)
               End Sub)
    End Sub
End Class
