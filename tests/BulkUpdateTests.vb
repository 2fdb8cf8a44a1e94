Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

' The Bulk Update screen (frmUpdate) of a master, opened and driven as a user does.
Public Class BulkUpdateTests

    ' Opens the screen as main does once its start guard lets it: the values of SetVariables, then
    ' the form, which loads its master when shown.
    Private Shared Function Open(ByVal mstPk As Integer, Optional ByVal vertical As Integer = 1) As frmUpdate
        ' StartTests.StartAs runs before the form is constructed because the form loads its master
        ' when shown and needs those values. The vertical is 1 unless a test passes another, as
        ' the vertical-44 test does.
        StartTests.StartAs(mstPk, vertical)
        Dim f As New frmUpdate()
        f.Show()
        Ui.Pump(10)
        Return f
    End Function

    ' The control that has the keyboard focus (the grid's view or the box editing a cell).
    Private Shared Function Focused(ByVal c As Control) As Control
        ' After a message box the window manager gives the focus back a little later.
        For i = 1 To 50
            ' Checks up to 50 times, calling Ui.Pump(1) between checks, and stops as soon as the
            ' control contains the focus. If it never does, the search below still runs.
            If c.ContainsFocus Then Exit For
            Ui.Pump(1)
        Next
        ' Recurses into the first child that contains the focus, so the result is the innermost
        ' focused control, such as a cell's edit box rather than the grid around it.
        For Each child As Control In c.Controls
            If child.ContainsFocus Then Return Focused(child)
        Next
        ' Still without it: the control that the form last made active.
        If TypeOf c Is Form AndAlso CType(c, Form).ActiveControl IsNot Nothing Then Return CType(c, Form).ActiveControl
        ' When no child claims the focus, a form gives its ActiveControl and any other control
        ' gives itself. A key or character therefore always has a target.
        Return c
    End Function

    ' A key stroke on the focused control of the screen, as the message loop delivers it.
    Private Shared Sub Key(ByVal f As Form, ByVal keyData As Keys)
        ' Ui.Pump runs before the target is looked up and again after the handler, so the
        ' assertions that follow see the key's effects.
        Ui.Pump()
        ' Only the innermost focused control gets OnKeyDown here. Unlike Type, the form's own
        ' handler is not raised first.
        Raise(Focused(f), "OnKeyDown", New KeyEventArgs(keyData))
        Ui.Pump()
    End Sub

    ' Typed characters: the form sees each first (KeyPreview), then the focused control, and a text
    ' box takes the character when nobody handled it.
    Private Shared Sub Type(ByVal f As Form, ByVal text As String)
        For Each ch As Char In text
            ' One KeyPressEventArgs is shared by the form and the control, so a Handled flag or a
            ' KeyChar changed by the form is what the control sees.
            Dim e As New KeyPressEventArgs(ch)
            ' The target is taken before the form's handler runs, so it is the control that had
            ' the focus when the character arrived, even if the form moves the focus.
            Dim target = Focused(f)
            Raise(f, "OnKeyPress", e)
            If Not e.Handled Then Raise(target, "OnKeyPress", e)
            ' Only an unhandled, non-zero character is inserted, into whatever text box holds the
            ' focus after both handlers, and it replaces the selection. A handler that sets
            ' KeyChar to ChrW(0) drops the character without marking it handled.
            If Not e.Handled AndAlso e.KeyChar <> ChrW(0) AndAlso TypeOf Focused(f) Is TextBoxBase Then CType(Focused(f), TextBoxBase).SelectedText = e.KeyChar
            Ui.Pump(1)
        Next
    End Sub

    ''' <summary>
    ''' Scans the rows in order and returns the first whose Code cell converts to the given integer,
    ''' or Nothing when none matches. Callers index Cells on the result directly, so an unknown code
    ''' ends in a null reference.
    ''' </summary>
    Private Shared Function Row(ByVal g As UltraGrid, ByVal code As Integer) As UltraGridRow
        For Each r As UltraGridRow In g.Rows
            If CInt(r.Cells("Code").Value) = code Then Return r
        Next
        Return Nothing
    End Function

    ' Selects a cell as a click does, and types text into it followed by Enter.
    Private Shared Sub Enter(ByVal f As frmUpdate, ByVal cell As UltraGridCell, ByVal text As String)
        ' Making the cell active and focusing the grid takes the place of a click, so the typed
        ' characters reach that cell. The Enter that follows commits the edit and brings up any
        ' message about the value.
        f.grdData.ActiveCell = cell
        f.grdData.Focus()
        Type(f, text)
        Key(f, Keys.Enter)
    End Sub

    ''' <summary>
    ''' A cell counts as changed only with all three marks: blue text, bold text and a LavenderBlush
    ''' back colour on its row. The row colour alone is not enough, because another changed cell in
    ''' the same row keeps it; UndoPutsTheLoadedValueBack relies on this.
    ''' </summary>
    Private Shared Function Changed(ByVal c As UltraGridCell) As Boolean
        Return c.Appearance.ForeColor = Color.Blue AndAlso c.Appearance.FontData.Bold = DefaultableBoolean.True AndAlso c.Row.Appearance.BackColor = Color.LavenderBlush
    End Function

    <Fact>
    Public Sub LoadShowsTheMasterWithItsAttributes()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim g = f.grdData
                   Dim cols = g.DisplayLayout.Bands(0).Columns
                   Assert.Equal("Item Master", f.Text)
                   ' Master 1 loads 13 item rows, and the screen caption is the master's name.
                   Assert.Equal(13, g.Rows.Count)
                   Assert.Equal("Cough Syrup 100ml", Row(g, 102).Cells("Name").Value)
                   ' Category captions come from the vertical's headers; a disabled category and an
                   ' attribute of a menu group that is not activated give no column.
                   Assert.True(cols.Exists("Brand") AndAlso cols.Exists("Web Name"))
                   Assert.False(cols.Exists("Season") OrElse cols.Exists("Loyalty Points") OrElse cols.Exists("Sale Tax Code"))
                   Assert.Equal("Matrix", Row(g, 120).Cells("Product Type").Text)
                   ' The drop-down lists are counted rather than read: three product types and
                   ' four manufacturers in this data. Product type of row 120 shows its text,
                   ' Matrix, not its code.
                   Assert.Equal(3, cols("Product Type").ValueList.ValueListItems.Count)
                   Assert.Equal(4, cols("Manufacturer").ValueList.ValueListItems.Count)
                   Assert.Equal("Blue", Row(g, 104).Cells("Colour").Text)
                   ' Unique, locked, not bulk-updatable, view-query and company columns are read-only.
                   For Each c In {"Code", "Alias", "EAN Code", "Current Stock", "Company Name", "Division Name"}
                       Assert.Equal(Activation.NoEdit, cols(c).CellActivation)
                       ' A read-only column is marked both by NoEdit activation and by a Cornsilk
                       ' back colour, so the loop checks both for every listed column.
                       Assert.Equal(Color.Cornsilk, cols(c).CellAppearance.BackColor)
                   Next
                   Assert.Equal(Activation.AllowEdit, cols("Name").CellActivation)
                   ' Each number column keeps its own format: Purchase Price has three decimals,
                   ' MRP has two.
                   Assert.Equal("0.000", cols("Purchase Price").Format)
                   Assert.Equal("0.00", cols("MRP").Format)
                   ' The launch date of row 101 shows as day/month/year text.
                   Assert.Equal("01/04/2022", Row(g, 101).Cells("Launch Date").Text)
                   ' The counter gives the active row's position over the rows shown, here the
                   ' first of 13 right after the load.
                   Assert.Equal("1 of 13", f.lblRowNo.Text)
                   ' A normal load leaves Ui.Seen empty.
                   Assert.Empty(Ui.Seen)
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadSaysWhenThereAreNoAttributesOrRows()
        Ui.Run(Sub()
                   ' Master 5 has no attributes; main opens it once it allows the bulk update.
                   StartTests.StartAs(5)
                   ' Master 5 normally does not allow bulk update, so the flag is set only for
                   ' this test and cleared in Finally. Every distributor is made global for the
                   ' test.
                   Con.ExecuteQry("update CUSTOM_MASTER set MST_ALLOW_BULKUPDATE = 1 where MST_PK = 5", True, Nothing, 30)
                   Con.ExecuteQry("update MED_DISTRIBUTOR_MAST set is_global = 1", True, Nothing, 30)
                   Try
                       ' The form of master 5 is disposed at once; only the message it gave is
                       ' checked.
                       Open(5).Dispose()
                       Assert.Contains(Ui.Seen, Function(m) m.StartsWith("Attributes not found"))
                       ' Master 11 builds its grid but has no rows, and the grid is left with
                       ' none.
                       Dim f = Open(11)
                       Assert.Contains(Ui.Seen, Function(m) m.StartsWith("No records found"))
                       Assert.Equal(0, f.grdData.Rows.Count)
                   Finally
                       Con.ExecuteQry("update CUSTOM_MASTER set MST_ALLOW_BULKUPDATE = 0 where MST_PK = 5", True, Nothing, 30)
                       ' The Finally block sets every distributor back to non-global except code
                       ' 5, which is left global.
                       Con.ExecuteQry("update MED_DISTRIBUTOR_MAST set is_global = 0 where MDM_DIST_CODE <> 5", True, Nothing, 30)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub EditMarksTheChangeAndTypingTheLoadedValueBackClearsIt()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   ' Row 102 loads as "Cough Syrup 100ml". Typing that text back gives black text
                   ' and a white row again, so the marks come from comparing with the loaded
                   ' value, not from an edit having taken place.
                   Dim cell = Row(f.grdData, 102).Cells("Name")
                   Enter(f, cell, "Syrup")
                   Assert.Equal("Syrup", cell.Value)
                   Assert.True(Changed(cell))
                   Enter(f, cell, "Cough Syrup 100ml")
                   Assert.Equal(Color.Black, cell.Appearance.ForeColor)
                   Assert.Equal(Color.White, cell.Row.Appearance.BackColor)
               End Sub)
    End Sub

    <Fact>
    Public Sub EditRefusesDuplicatesEmptiesBarredCharactersAndMatrixCategories()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim g = f.grdData
                   ' cough100 matches row 102's Short Name COUGH100 apart from case, and the entry
                   ' is refused as a duplicate.
                   Enter(f, Row(g, 101).Cells("Short Name"), "cough100")
                   Assert.Contains("Duplicate values not allowed", Ui.Seen)
                   ' Escape abandons the refused edit, and the cell keeps its loaded value
                   ' PARA500.
                   Key(f, Keys.Escape)
                   Assert.Equal("PARA500", Row(g, 101).Cells("Short Name").Value)
                   g.ActiveCell = Row(g, 101).Cells("Name")
                   g.Focus()
                   ' F2 puts the cell in edit mode, so the focused control is its edit box, which
                   ' is cleared directly to make an empty value.
                   Key(f, Keys.F2)
                   CType(Focused(f), TextBoxBase).Clear()
                   Key(f, Keys.Enter)
                   Assert.Contains("Empty values not allowed", Ui.Seen)
                   Key(f, Keys.Escape)
                   Assert.Equal("Paracetamol 500mg Tab", Row(g, 101).Cells("Name").Value)
                   ' Quotes and the pipe are never typed; a flagged column also drops the special
                   ' characters; category cells of a matrix item (product type 4) take nothing.
                   Enter(f, Row(g, 103).Cells("Name"), "Hand's ""Gel""|")
                   ' From Hand's "Gel"| the apostrophe, both quotes and the pipe are dropped,
                   ' which leaves Hands Gel.
                   Assert.Equal("Hands Gel", Row(g, 103).Cells("Name").Value)
                   Enter(f, Row(g, 103).Cells("Remarks"), "50% off!")
                   ' In Remarks the % and ! are dropped as well, so "50% off!" becomes "50 off".
                   Assert.Equal("50 off", Row(g, 103).Cells("Remarks").Value)
                   ' Row 120 is the matrix item. Typing Z into its Brand cell leaves the code 101
                   ' and no change marks.
                   Enter(f, Row(g, 120).Cells("Brand"), "Z")
                   Assert.Equal(101, CInt(Row(g, 120).Cells("Brand").Value))
                   Assert.False(Changed(Row(g, 120).Cells("Brand")))
               End Sub)
    End Sub

    <Fact>
    Public Sub EmployeeMobileAndEmailAreChecked()
        Ui.Run(Sub()
                   Dim f = Open(109)
                   Dim g = f.grdData
                   ' Master 109 holds employees. 12-345 is refused as a mobile number, while
                   ' 984-501-2399 is taken with its dashes.
                   Enter(f, Row(g, 2).Cells("Mobile"), "12-345")
                   Assert.Contains("Not a valid mobile number", Ui.Seen)
                   Key(f, Keys.Escape)
                   Enter(f, Row(g, 2).Cells("E-mail"), "anita@")
                   Assert.Contains("not a valid email Id", Ui.Seen)
                   Key(f, Keys.Escape)
                   ' After Escape the refused e-mail leaves the loaded address in place.
                   Assert.Equal("anita@example.com", Row(g, 2).Cells("E-mail").Value)
                   Enter(f, Row(g, 2).Cells("Mobile"), "984-501-2399")
                   Assert.Equal("984-501-2399", Row(g, 2).Cells("Mobile").Value)
                   ' Ui.Seen holds exactly two entries, one for each refused value and none for
                   ' the accepted number.
                   Assert.Equal(2, Ui.Seen.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub UndoPutsTheLoadedValueBack()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim name = Row(f.grdData, 104).Cells("Name")
                   Dim mrp = Row(f.grdData, 104).Cells("MRP")
                   Enter(f, name, "Bottle")
                   Enter(f, mrp, "310")
                   f.grdData.ActiveCell = name
                   ' Ctrl+Z on the active Name cell gives back Steel Water Bottle with black text.
                   ' The row stays LavenderBlush because its MRP is still changed.
                   Key(f, Keys.Control Or Keys.Z)
                   Assert.Equal("Steel Water Bottle", name.Value)
                   Assert.Equal(Color.Black, name.Appearance.ForeColor)
                   Assert.Equal(Color.LavenderBlush, name.Row.Appearance.BackColor)
                   f.grdData.ActiveCell = mrp
                   ' Delete on the active MRP cell gives back the loaded 299. With no change left
                   ' in the row, the row turns white.
                   Key(f, Keys.Delete)
                   Assert.Equal(299D, CDec(mrp.Value))
                   Assert.Equal(Color.White, mrp.Row.Appearance.BackColor)
               End Sub)
    End Sub

    <Fact>
    Public Sub CopyPastesIntoACellASelectionAndTheWholeColumn()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim g = f.grdData
                   g.ActiveCell = Row(g, 101).Cells("Min Qty")
                   ' Row 101's Min Qty is 10. Ctrl+C there and Ctrl+V on row 102 put 10 in row 102
                   ' with all the change marks.
                   Key(f, Keys.Control Or Keys.C)
                   g.ActiveCell = Row(g, 102).Cells("Min Qty")
                   Key(f, Keys.Control Or Keys.V)
                   Assert.Equal(10, CInt(Row(g, 102).Cells("Min Qty").Value))
                   Assert.True(Changed(Row(g, 102).Cells("Min Qty")))
                   ' A click on one cell and a shift-click on the next select the two.
                   g.ActiveCell = Row(g, 103).Cells("Min Qty")
                   ' The selection is cleared and exactly rows 103 and 104 are selected. The paste
                   ' fills those two cells, and row 105 keeps its 1.
                   g.Selected.Cells.Clear()
                   Row(g, 103).Cells("Min Qty").Selected = True
                   Row(g, 104).Cells("Min Qty").Selected = True
                   Key(f, Keys.Control Or Keys.V)
                   Assert.Equal({10, 10, 1}, {CInt(Row(g, 103).Cells("Min Qty").Value), CInt(Row(g, 104).Cells("Min Qty").Value), CInt(Row(g, 105).Cells("Min Qty").Value)})
                   ' Ctrl+Shift+V asks before filling the whole column. With No queued, row 105
                   ' still holds 1.
                   Ui.Answers.Enqueue("No")
                   Key(f, Keys.Control Or Keys.Shift Or Keys.V)
                   Assert.Equal(1, CInt(Row(g, 105).Cells("Min Qty").Value))
                   Ui.Answers.Enqueue("Yes")
                   Key(f, Keys.Control Or Keys.Shift Or Keys.V)
                   Assert.Contains("Do you wish to paste on entire column? ", Ui.Seen)
                   ' With Yes, every one of the 13 rows holds 10.
                   For Each r As UltraGridRow In g.Rows
                       Assert.Equal(10, CInt(r.Cells("Min Qty").Value))
                   Next
                   ' Locked, unique and no-duplicate columns neither copy nor take a paste.
                   For Each c In {"Alias", "Code", "Short Name"}
                       g.ActiveCell = Row(g, 101).Cells(c)
                       Key(f, Keys.Control Or Keys.C)
                       g.ActiveCell = Row(g, 102).Cells(c)
                       Key(f, Keys.Control Or Keys.V)
                       ' In these columns neither the copy nor the paste marks row 102, and its
                       ' Short Name stays COUGH100.
                       Assert.False(Changed(Row(g, 102).Cells(c)))
                   Next
                   Assert.Equal("COUGH100", Row(g, 102).Cells("Short Name").Value)
               End Sub)
    End Sub

    <Fact>
    Public Sub ShowModifiedAndTheRowCounterFollowHiddenAndFilteredRows()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim g = f.grdData
                   ' Two MRP edits, on rows 103 and 107, are the only changes. Show modified
                   ' therefore leaves two rows visible and changes its caption to Show all.
                   Enter(f, Row(g, 103).Cells("MRP"), "56")
                   Enter(f, Row(g, 107).Cells("MRP"), "46")
                   f.btnModifed.PerformClick()
                   Assert.Equal("Show all", f.btnModifed.Text)
                   Assert.Equal(2, g.Rows.Cast(Of UltraGridRow)().Count(Function(r) Not r.Hidden))
                   g.ActiveRow = Row(g, 107)
                   ' The counter counts visible rows only, so row 107 is the second of the two
                   ' shown.
                   Assert.Equal("2 of 2", f.lblRowNo.Text)
                   f.btnModifed.PerformClick()
                   Assert.Equal("Show modified", f.btnModifed.Text)
                   ' A second click shows all 13 rows again and restores the caption.
                   Assert.Equal(13, g.Rows.Cast(Of UltraGridRow)().Count(Function(r) Not r.Hidden))
                   ' A column filter on product type 4 leaves four rows, and row 121 is the second
                   ' of them, so the counter follows filters as well as hidden rows.
                   g.Rows.ColumnFilters("Product Type").FilterConditions.Add(FilterComparisionOperator.Equals, 4)
                   g.ActiveRow = Row(g, 121)
                   Assert.Equal("2 of 4", f.lblRowNo.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub EnterMovesDownOrRightF2EditsAndFindGoesToTheField()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim g = f.grdData
                   ' The Enter direction list offers Below Cell and then Next Cell. Index 0 is in
                   ' force until it is changed.
                   Assert.Equal({"Below Cell", "Next Cell"}, f.cmbenter.Items.Cast(Of Object)().Select(Function(i) i.DisplayText.ToString()).ToArray())
                   g.ActiveCell = Row(g, 102).Cells("HSN Code")
                   ' With Below Cell, Enter on row 102's HSN Code moves to row 103 in the same
                   ' column.
                   Key(f, Keys.Enter)
                   Assert.Equal(103, CInt(g.ActiveCell.Row.Cells("Code").Value))
                   Assert.Equal("HSN Code", g.ActiveCell.Column.Key)
                   ' With Next Cell, Enter moves right from HSN Code to Remarks and stays on row
                   ' 103.
                   f.cmbenter.SelectedIndex = 1
                   Key(f, Keys.Enter)
                   Assert.Equal(103, CInt(g.ActiveCell.Row.Cells("Code").Value))
                   Assert.Equal("Remarks", g.ActiveCell.Column.Key)
                   Key(f, Keys.F2)
                   Assert.True(g.ActiveCell.IsInEditMode)
                   ' F2 puts the caret after the last character, so SelStart equals the text
                   ' length.
                   Assert.Equal(g.ActiveCell.Text.Length, g.ActiveCell.SelStart)
                   Key(f, Keys.Escape)
                   ' OnWindow is armed before Ctrl+F opens the Find window. It types Web Name and
                   ' presses Enter there, and the grid's active cell moves to that column.
                   OnWindow("Find Data Field", Sub(w)
                                                   Dim box = w.Controls.OfType(Of TextBox)().First()
                                                   box.Text = "Web Name"
                                                   Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                                               End Sub)
                   Key(f, Keys.Control Or Keys.F)
                   Assert.Equal("Web Name", g.ActiveCell.Column.Key)
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesTheChangedCellsAndShowsThemAfterRefresh()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim g = f.grdData
                   ' Row 106 gets a new name and the selling price 1799. The price is read back
                   ' from MIH_MRP.
                   Enter(f, Row(g, 106).Cells("Name"), "Wrist Watch W6")
                   Enter(f, Row(g, 106).Cells("Selling Price"), "1799")
                   f.btnUpdate.PerformClick()
                   Assert.Contains(Ui.Seen, Function(m) m.StartsWith("Details saved"))
                   Assert.Equal("Wrist Watch W6", Scalar("select MIH_ITEM_NAME from med_item_hdr where MIH_ITEM_CODE = 106"))
                   Assert.Equal(1799D, CDec(Scalar("select MIH_MRP from med_item_hdr where MIH_ITEM_CODE = 106")))
                   ' After the save the grid shows the saved name without change marks.
                   Assert.Equal("Wrist Watch W6", Row(g, 106).Cells("Name").Value)
                   Assert.False(Changed(Row(g, 106).Cells("Name")))
                   ' The grid was built again after the save: its drop-downs too, without a fault.
                   Assert.Equal("Matrix", Row(g, 120).Cells("Product Type").Text)
                   ' Ui.Seen holds only the Details saved message: nothing is asked before the
                   ' save, and the rebuilt grid raises nothing.
                   Assert.Equal(1, Ui.Seen.Count)
               End Sub)
    End Sub

    ' An emptied cell is saved by the rules of FormatQryValue: a number as 0, a text as ''.
    <Fact>
    Public Sub SaveWritesAnEmptiedNumberAsZeroAndAnEmptiedTextAsEmpty()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   For Each c In {"Min Qty", "Remarks"}
                       f.grdData.ActiveCell = Row(f.grdData, 106).Cells(c)
                       ' F2 then Clear empties each cell through its edit box, and Enter commits
                       ' the empty value.
                       Key(f, Keys.F2)
                       CType(Focused(f), TextBoxBase).Clear()
                       Key(f, Keys.Enter)
                   Next
                   f.btnUpdate.PerformClick()
                   Assert.Contains(Ui.Seen, Function(m) m.StartsWith("Details saved"))
                   ' The emptied Min Qty reads back as 0 and the emptied Remarks as an empty
                   ' string.
                   Assert.Equal(0, CInt(Scalar("select MIH_ITEM_MIN_QTY from med_item_hdr where MIH_ITEM_CODE = 106")))
                   Assert.Equal("", Scalar("select MIH_REMARKS from med_item_hdr where MIH_ITEM_CODE = 106"))
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveOfCustomersGoesThroughTheAccountsComponentAndAFailureRollsBack()
        Ui.Run(Sub()
                   Dim f = Open(3)
                   ' Master 3 holds customers. A credit-days change is written to
                   ' MED_CUSTOMER_MAST, and AccountsDLL.Committed then holds an entry with code 3
                   ' and name City Clinic.
                   Enter(f, Row(f.grdData, 3).Cells("Credit Days"), "20")
                   f.btnUpdate.PerformClick()
                   Assert.Equal(20, CInt(Scalar("select MCM_CREDIT_DAYS from MED_CUSTOMER_MAST where MCM_CUST_CODE = 3")))
                   Assert.Equal(3, CInt(AccountsDLL.Committed(0)(3)))
                   Assert.Equal("City Clinic", AccountsDLL.Committed(0)(4))
                   f.Dispose()
                   ' Customer 3's new credit days are written, then the accounts component refuses
                   ' customer 4, who has no name: nothing stays, in the table or the component.
                   Con.ExecuteQry("update MED_CUSTOMER_MAST set MCM_CUST_NAME = '' where MCM_CUST_CODE = 4", True, Nothing, 30)
                   Try
                       f = Open(3)
                       Enter(f, Row(f.grdData, 3).Cells("Credit Days"), "25")
                       ' Customer 4's row, whose name was just emptied, is the one the accounts
                       ' component refuses.
                       Enter(f, Row(f.grdData, 4).Cells("Credit Days"), "25")
                       f.btnUpdate.PerformClick()
                       Assert.Contains("Save failed" & vbNewLine & "Ledger code and name are required", Ui.Seen)
                       ' Both values are as they were before this save: 20 from the first save for
                       ' customer 3 and 7 for customer 4. The write for customer 3 was therefore
                       ' undone along with the failure.
                       Assert.Equal({20, 7}, {CInt(Scalar("select MCM_CREDIT_DAYS from MED_CUSTOMER_MAST where MCM_CUST_CODE = 3")), CInt(Scalar("select MCM_CREDIT_DAYS from MED_CUSTOMER_MAST where MCM_CUST_CODE = 4"))})
                       Assert.Empty(AccountsDLL.Committed)
                       ' After the failed save the change marks stay, so the edits are still there
                       ' to be saved again.
                       Assert.True(Changed(Row(f.grdData, 3).Cells("Credit Days")))
                   Finally
                       ' The Finally block gives customer 4 back its name for the other tests.
                       Con.ExecuteQry("update MED_CUSTOMER_MAST set MCM_CUST_NAME = 'Ravi Stores' where MCM_CUST_CODE = 4", True, Nothing, 30)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub RefreshHelpAndExitAskFirst()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   Dim cell = Row(f.grdData, 108).Cells("Remarks")
                   Enter(f, cell, "Gone")
                   ' Refresh with a change pending asks first. With No the typed Gone stays; with
                   ' Yes the grid reloads and shows Not traded.
                   Ui.Answers.Enqueue("No")
                   f.btnClear.PerformClick()
                   Assert.Equal("Gone", Row(f.grdData, 108).Cells("Remarks").Value)
                   Ui.Answers.Enqueue("Yes")
                   f.btnClear.PerformClick()
                   Assert.Equal("Not traded", Row(f.grdData, 108).Cells("Remarks").Value)
                   ' The refresh question is the first entry in Ui.Seen.
                   Assert.Equal("Your changes will be ignored! wish to continue refreshing ?", Ui.Seen(0))
                   Dim help As String = Nothing
                   ' The help text is read and the window closed inside OnWindow, so PerformClick
                   ' on the help button returns.
                   OnWindow("Help - Master Bulk Update", Sub(w)
                                                             help = w.Controls(0).Text
                                                             w.Close()
                                                         End Sub)
                   f.btnhelp.PerformClick()
                   Assert.Contains("How to copy and Paste cell value?", help)
                   Enter(f, Row(f.grdData, 108).Cells("Remarks"), "Gone")
                   Ui.Answers.Enqueue("No")
                   ' Exit with a change pending asks first. With No the form stays visible; with
                   ' Yes it is either disposed or hidden.
                   f.btnexit.PerformClick()
                   Assert.True(f.Visible)
                   Assert.StartsWith("Your changes are not updated..", Ui.Seen.Last())
                   Ui.Answers.Enqueue("Yes")
                   f.btnexit.PerformClick()
                   Assert.True(f.IsDisposed OrElse Not f.Visible)
                   ' Closing keeps the grid layout of the master.
                   Assert.Contains("Remarks", CStr(Scalar("select mgl_value from med_grid_layout where mgl_mst_pk = 1")))
               End Sub)
    End Sub

    <Fact>
    Public Sub DesignIsAppliedSavedAndReset()
        Ui.Run(Sub()
                   Dim f = Open(109)
                   Dim cols = f.grdData.DisplayLayout.Bands(0).Columns
                   Assert.Equal("Employee Master", f.Text)
                   ' Master 109 opens with User ID hidden and Name 180 wide.
                   Assert.True(cols("User ID").Hidden)
                   Assert.Equal(180, cols("Name").Width)
                   cols("Mobile").Hidden = True
                   ' Mobile is hidden and the design saved, and a fresh form of the same master
                   ' shows both columns hidden.
                   f.btnsaveui.PerformClick()
                   Assert.Contains("Design saved successfully", Ui.Seen)
                   f.Dispose()
                   f = Open(109)
                   cols = f.grdData.DisplayLayout.Bands(0).Columns
                   Assert.True(cols("Mobile").Hidden AndAlso cols("User ID").Hidden)
                   Ui.Answers.Enqueue("Yes")
                   ' Reset, answered Yes, shows Mobile and User ID again and leaves no stored
                   ' layout row for master 109.
                   f.btnresetui.PerformClick()
                   cols = f.grdData.DisplayLayout.Bands(0).Columns
                   Assert.False(cols("Mobile").Hidden OrElse cols("User ID").Hidden)
                   Assert.Equal(0, CInt(Scalar("select count(*) from custom_master_bulk_update_layout where cmbul_mst_fk = 109")))
               End Sub)
    End Sub

    ' A date literal keeps its date on a machine whose regional settings put the day first.
    <Fact>
    Public Sub DateLiteralKeepsItsDateOnADayFirstMachine()
        Ui.Run(Sub()
                   Dim f = Open(1)
                   ' The thread culture is kept and put back in Finally, so a failure here cannot
                   ' leave later tests running under en-GB.
                   Dim culture = Threading.Thread.CurrentThread.CurrentCulture
                   Dim literal As String
                   ' en-GB puts the day first, and the literal for item 101's launch date is built
                   ' under it.
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
                   Try
                       literal = f.FormatQryValue("Launch Date", Row(f.grdData, 101).Cells("Launch Date").Value)
                   Finally
                       Threading.Thread.CurrentThread.CurrentCulture = culture
                   End Try
                   ' One matching row shows that the literal still means the stored date when read
                   ' back in a query.
                   Assert.Equal(1, CInt(Scalar("select count(*) from med_item_hdr where MIH_ITEM_CODE = 101 and MIH_LAUNCH_DATE = " & literal)))
               End Sub)
    End Sub

    ' Vertical 44 asks which items to load: AP items (codes below 500000) may change only their
    ' tax codes and quantities, the other items everything the attributes allow.
    <Fact>
    Public Sub Vertical44ChoosesApOrOtherItems()
        Ui.Run(Sub()
                   ' The choice window that vertical 44 opens is answered from OnWindow with the
                   ' AP button.
                   OnWindow("MELLANIA Bulk Update", Sub(w) CType(w, frmAP).btnAP.PerformClick())
                   Dim f = Open(1, 44)
                   Dim g = f.grdData
                   Dim cols = g.DisplayLayout.Bands(0).Columns
                   ' AP gives 12 rows, all with codes below 500000.
                   Assert.Equal(12, g.Rows.Count)
                   Assert.True(g.Rows.Cast(Of UltraGridRow)().All(Function(r) CInt(r.Cells("Code").Value) < 500000))
                   ' Only these four columns are editable, in this column order.
                   Assert.Equal({"Min Qty", "Max Qty", "Sale Tax Code", "Purchase Tax Code"}, cols.Cast(Of UltraGridColumn)().Where(Function(c) c.CellActivation = Activation.AllowEdit).Select(Function(c) c.Key).ToArray())
                   f.Dispose()
                   OnWindow("MELLANIA Bulk Update", Sub(w) CType(w, frmAP).btnOthers.PerformClick())
                   f = Open(1, 44)
                   ' Others gives the single item 500101, and its Name is editable.
                   Assert.Equal(500101, CInt(f.grdData.Rows(0).Cells("Code").Value))
                   Assert.Equal(1, f.grdData.Rows.Count)
                   Assert.Equal(Activation.AllowEdit, f.grdData.DisplayLayout.Bands(0).Columns("Name").CellActivation)
               End Sub)
    End Sub
End Class
