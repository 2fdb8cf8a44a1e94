Imports Infragistics.Win.UltraWinGrid

' The Matrix Extension screen (frmMatrixExtension), opened as main opens it and driven as a user does.
Public Class MatrixExtensionTests

    Private Shared Function Open() As frmMatrixExtension
        StartTests.StartAs(-1)
        Dim f As New frmMatrixExtension()
        f.Show()
        f.Activate()
        Ui.Pump(10)
        Return f
    End Function

    ' A key on a grid, as its view receives it; a key on the screen, as its KeyPreview sees it first.
    ' In a modal window no pumping follows: that would take the message that ends the window's loop.
    Private Shared Sub Key(ByVal g As UltraGrid, ByVal k As Keys, Optional ByVal pump As Boolean = True)
        ' Callers inside an OnWindow callback pass pump as False, so the key reaches the list
        ' while its modal loop keeps running.
        Raise(g.Controls(0), "OnKeyDown", New KeyEventArgs(k))
        If pump Then Ui.Pump()
    End Sub

    ''' <summary>
    ''' Screen keys such as F3 to F12 go through here, to the form's own OnKeyDown. This overload
    ''' always pumps, so the tests use it only on the main screen and never inside a modal callback.
    ''' </summary>
    Private Shared Sub Key(ByVal f As Form, ByVal k As Keys)
        Raise(f, "OnKeyDown", New KeyEventArgs(k))
        Ui.Pump()
    End Sub

    ''' <summary>
    ''' Depth-first search: each child's whole subtree is searched before its next sibling, and the
    ''' first UltraGrid in Controls order wins. An UltraGrid is returned as soon as it is met, so
    ''' its own children are never searched. The result is Nothing when the window holds no grid.
    ''' </summary>
    Private Shared Function GridOf(ByVal w As Control) As UltraGrid
        For Each c As Control In w.Controls
            ' The Return converts the Control to UltraGrid implicitly, which the TypeOf test above
            ' makes hold.
            If TypeOf c Is UltraGrid Then Return c
            Dim g = GridOf(c)
            If g IsNot Nothing Then Return g
        Next
        Return Nothing
    End Function

    ' In a pop-up list: the row whose column col shows text, then Enter.
    Private Shared Sub Choose(ByVal w As Form, ByVal col As Integer, ByVal text As String)
        Dim g = GridOf(w)
        ' First throws when no row shows the text, so a missing list entry stops the test here
        ' rather than letting it pick a wrong row.
        g.ActiveRow = g.Rows.Cast(Of UltraGridRow)().First(Function(r) CStr(r.Cells(col).Value) = text)
        ' Enter on the active row is what picks it; pump stays False because this runs inside the
        ' pop-up's modal loop.
        Key(g, Keys.Enter, False)
    End Sub

    ' Enter on the item row of the header opens the item list; the item is chosen there and the
    ' load question answered with answer.
    Private Shared Sub PickItem(ByVal f As frmMatrixExtension, ByVal name As String, ByVal answer As String)
        ' The callback is registered before Enter opens the list, so it is waiting when the modal
        ' window appears; column 1 of that list holds the item names.
        OnWindow("Matrix Extension - New", Sub(w) Choose(w, 1, name))
        ' This answer goes in before Enter because the load question comes only after the item is
        ' chosen. An earlier Enqueue by the caller comes first, ahead of this one.
        Ui.Answers.Enqueue(answer)
        ' Header row 1 is the item row; row 0 is the department row used in the first test.
        f.GrdHead.ActiveRow = f.GrdHead.Rows(1)
        Key(f.GrdHead, Keys.Enter)
        Ui.Pump(10)
    End Sub

    ' The control with the keyboard focus.
    Private Shared Function Focused(ByVal c As Control) As Control
        ' Walks down through the child that contains the focus until no child does, and returns
        ' the deepest one. When none of the form's children holds the focus, it returns the form
        ' itself.
        For Each child As Control In c.Controls
            If child.ContainsFocus Then Return Focused(child)
        Next
        Return c
    End Function

    ' Typed characters: the screen sees each first (KeyPreview), then the focused control; a text
    ' box takes the character when nobody handled it. Enter ends the typing.
    Private Shared Sub Type(ByVal f As frmMatrixExtension, ByVal cell As UltraGridCell, ByVal text As String)
        ' The cell is made active and the grid focused first, so that Focused below finds the
        ' grid, or the cell's editor once it appears.
        f.GrdMatrix.ActiveCell = cell
        f.GrdMatrix.Focus()
        Ui.Pump(2)
        For Each ch As Char In text
            Dim e As New KeyPressEventArgs(ch)
            Raise(f, "OnKeyPress", e)
            ' Focused(f) is evaluated again for every character, because focus can move from the
            ' grid to an edit control after the first key.
            If Not e.Handled Then Raise(Focused(f), "OnKeyPress", e)
            ' SelectedText replaces any selection with the character, so the first typed character
            ' overwrites the cell's selected text, as typing would.
            If Not e.Handled AndAlso TypeOf Focused(f) Is TextBoxBase Then CType(Focused(f), TextBoxBase).SelectedText = e.KeyChar
            Ui.Pump(1)
        Next
        ' Enter goes straight to the focused control, not through the form's KeyPreview, and ends
        ' the cell's edit. Rules checked on commit, such as the duplicate EAN message, show up
        ' after this key.
        Raise(Focused(f), "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Ui.Pump()
    End Sub

    Private Shared Function Cell(ByVal f As frmMatrixExtension, ByVal row As Integer, ByVal col As String) As UltraGridCell
        ' Rows are taken by position in the grid's Rows collection and columns by key, so row 3 is
        ' the fourth loaded combination.
        Return f.GrdMatrix.Rows(row).Cells(col)
    End Function

    ' A key on a cell that is not being edited.
    Private Shared Sub KeyOn(ByVal f As frmMatrixExtension, ByVal c As UltraGridCell, ByVal k As Keys)
        ' Only the active cell is set, without entering edit mode, so keys such as A, P, Y, N,
        ' Delete or Ctrl+C act on the cell as a whole.
        f.GrdMatrix.ActiveCell = c
        Key(f.GrdMatrix, k)
    End Sub

    Private Shared Function Names(ByVal f As frmMatrixExtension) As List(Of String)
        ' CRLF is replaced before LF, so a CRLF becomes one bar rather than two. A name of three
        ' lines, for example, becomes "Running Shoe|Brand:Stride|Shoe Size:7", one string that an
        ' assertion can compare.
        Return f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) CStr(r.Cells("Name").Value).Replace(vbCrLf, "|").Replace(vbLf, "|")).ToList()
    End Function

    <Fact>
    Public Sub DepartmentAndItemAreChosenFromTheirLists()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' On opening, the department row already shows a department before any choice
                   ' is made.
                   Assert.Equal("General Store", f.GrdHead.Rows(0).Cells(1).Value)
                   ' Column 0 of the department list holds the names; after Enter, column 2 of the
                   ' header holds the value this test expects for Footwear.
                   OnWindow("Matrix Extension - Select Department", Sub(w) Choose(w, 0, "Footwear"))
                   f.GrdHead.ActiveRow = f.GrdHead.Rows(0)
                   Key(f.GrdHead, Keys.Enter)
                   Assert.Equal(2, CInt(f.GrdHead.Rows(0).Cells(2).Value))
                   ' Once a department is chosen, the active row moves on to the item row, which
                   ' PickItem then uses.
                   Assert.Same(f.GrdHead.Rows(1), f.GrdHead.ActiveRow)
                   PickItem(f, "Running Shoe", "No")
                   Assert.Equal("Running Shoe", f.GrdHead.Rows(1).Cells(1).Value)
                   Assert.Equal(130, CInt(f.GrdHead.Rows(1).Cells(2).Value))
                   ' Seen(0) is the first message of the run, so the load question is asked before
                   ' anything else.
                   Assert.Contains("How do you like to load data?", Ui.Seen(0))
                   Assert.Equal({"Running Shoe|Brand:Stride|Shoe Size:7"}, Names(f))
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadKeepsStoredRowsAndAddsRealOrAllCombinations()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' No: the three stored rows (names from dbo.GetMatrix_name) and the one stock
                   ' combination not stored yet; the IM row is left out.
                   PickItem(f, "Classic T-Shirt", "No")
                   Assert.Equal({"Classic T-Shirt|Brand:Acme|Colour:Red|Size:S", "Classic T-Shirt|Brand:Acme|Colour:Red|Size:M",
                                 "Classic T-Shirt|Brand:Acme|Colour:Blue|Size:M", "Classic T-Shirt|Brand:Acme|Colour:Black|Size:L"}, Names(f))
                   ' Only the stock combination not stored yet is flagged IsNewRow; the three
                   ' stored rows carry 0.
                   Assert.Equal({0, 0, 0, 1}, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) CInt(r.Cells("IsNewRow").Value)))
                   Assert.Equal("Perc", f.GrdMatrix.Rows(0).Cells("Disc Type").Value)
                   ' Cancel: every combination of the allowed values, 1 x 3 x 3.
                   Ui.Answers.Enqueue("Yes")
                   PickItem(f, "Classic T-Shirt", "Cancel")
                   Assert.Equal(9, f.GrdMatrix.Rows.Count)
                   ' Of the 9 rows, 3 still carry IsNewRow 0, so the stored rows are kept among
                   ' all the combinations.
                   Assert.Equal(3, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Count(Function(r) CInt(r.Cells("IsNewRow").Value) = 0))
               End Sub)
    End Sub
    ' The ticks of a category list's rows, one digit each (1 ticked, 0 not).
    Private Shared Function Ticks(ByVal g As UltraGrid) As String
        ' Cell 0 holds each row's tick, turned into a digit. Three rows ticked, unticked and
        ' ticked give "101".
        Return String.Join("", g.Rows.Cast(Of UltraGridRow)().Select(Function(r) CStr(CInt(r.Cells(0).Value))))
    End Function

    <Fact>
    Public Sub NewCombinationsAddThePickedValuesNotYetInTheGrid()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   Dim seen As New List(Of String)
                   ' The title is matched as written, with its trailing space.
                   OnWindow("Matrix Extension : New Combinations ",
                            Sub(w)
                                Dim g = GridOf(w)
                                ' The first entry records the category names in column 0, in row
                                ' order; row i is the category that row i's list edits.
                                seen.Add(String.Join(",", g.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells(0).Value)))
                                OnWindow("Select Categories",
                                         Sub(l)
                                             Dim lg = GridOf(l)
                                             ' Traced through the expected ticks, starting on the
                                             ' colour list: Ctrl+A ticks all (111), Ctrl+Shift+A
                                             ' clears all (000), and Ctrl+Shift+U turns 000 into
                                             ' 111. Space then flips the active first row (011),
                                             ' Down moves to the second row without a change
                                             ' (011), and Space flips it (001). Only the third
                                             ' colour stays ticked.
                                             For Each k In {Keys.Control Or Keys.A, Keys.Control Or Keys.Shift Or Keys.A, Keys.Control Or Keys.Shift Or Keys.U, Keys.Space, Keys.Down, Keys.Space}
                                                 Key(lg, k, False)
                                                 seen.Add(Ticks(lg))
                                             Next
                                             Key(lg, Keys.Enter, False)
                                         End Sub)
                                ' Enter on column 1 of row 1 opens the list that the handler above
                                ' works on. The value it leaves there, Black, is the single ticked
                                ' entry.
                                g.ActiveCell = g.Rows(1).Cells(1)
                                Key(g, Keys.Enter, False)
                                seen.Add(CStr(g.Rows(1).Cells(1).Value))
                                ' Each opening needs its own handler: this one answers the size
                                ' list with Escape, which leaves row 2's value empty.
                                OnWindow("Select Categories", Sub(l) Key(GridOf(l), Keys.Escape, False))
                                g.ActiveCell = g.Rows(2).Cells(1)
                                Key(g, Keys.Enter, False)
                                seen.Add(CStr(g.Rows(2).Cells(1).Value))
                                ' The button takes the focus before the click, as a mouse click
                                ' would give it.
                                w.Controls.Find("btnOk", True)(0).Select()
                                CType(w.Controls.Find("btnOk", True)(0), Button).PerformClick()
                            End Sub)
                   ' F3 opens the New Combinations window; all the steps above run inside its
                   ' modal loop, so seen is complete once this call returns.
                   Key(f, Keys.F3)
                   Assert.Equal({"Brand,Colour,Size", "111", "000", "111", "011", "011", "001", "Black", ""}, seen)
                   ' Acme, Black and every size: S and M are new, L came from stock already.
                   Assert.Equal(6, f.GrdMatrix.Rows.Count)
                   Assert.Contains("Classic T-Shirt|Brand:Acme|Colour:Black|Size:S", Names(f))
                   Assert.Contains("Classic T-Shirt|Brand:Acme|Colour:Black|Size:M", Names(f))
               End Sub)
    End Sub

    <Fact>
    Public Sub ViewAndEditListTheItemsThatHaveCombinations()
        Ui.Run(Sub()
                   Dim f = Open()
                   Dim listed As New List(Of String)
                   ' The view list's title also ends with a space. Column 1 of the list holds item
                   ' names, captured before one is chosen.
                   OnWindow("Matrix Extension: View ", Sub(w)
                                                          listed.AddRange(GridOf(w).Rows.Cast(Of UltraGridRow)().Select(Function(r) CStr(r.Cells(1).Value)))
                                                          Choose(w, 1, "Running Shoe")
                                                      End Sub)
                   Key(f, Keys.F5)
                   Assert.Equal({"Classic T-Shirt", "Denim Jeans", "Running Shoe"}, listed)
                   Assert.Equal("Matrix Extension - View", f.Text)
                   Assert.Equal({"Running Shoe|Brand:Stride|Shoe Size:7"}, Names(f))
                   ' Loading in view mode asks nothing, unlike PickItem's load question.
                   Assert.Empty(Ui.Seen)
                   ' Nothing can be typed in view mode.
                   Dim e As New KeyPressEventArgs("R"c)
                   f.GrdMatrix.ActiveCell = Cell(f, 0, "Rack")
                   ' The key press goes straight to the grid's OnKeyPress, and in view mode the
                   ' grid marks it handled so no text reaches a cell.
                   Raise(f.GrdMatrix, "OnKeyPress", e)
                   Assert.True(e.Handled)
                   ' F4 opens the edit list; choosing from it switches the title and reloads the
                   ' grid with that item's rows.
                   OnWindow("Matrix Extension - Edit", Sub(w) Choose(w, 1, "Denim Jeans"))
                   Key(f, Keys.F4)
                   Assert.Equal("Matrix Extension - Edit", f.Text)
                   Assert.Equal({"Denim Jeans|Colour:Blue|Size:M", "Denim Jeans|Colour:Black|Size:L"}, Names(f))
               End Sub)
    End Sub

    <Fact>
    Public Sub CellsKeepTheirRules()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   ' Numbers: negative and fractional quantities are refused.
                   Type(f, Cell(f, 3, "Reorder Min Qty"), "-3")
                   Type(f, Cell(f, 3, "Reorder Min Qty"), "2.5")
                   Assert.Equal(0, Cell(f, 3, "Reorder Min Qty").Value)
                   ' Value columns take decimals, and any accepted change sets the row's Edited
                   ' flag to 1.
                   Type(f, Cell(f, 3, "Reorder Max Value"), "12.5")
                   Assert.Equal(12.5, Cell(f, 3, "Reorder Max Value").Value)
                   Assert.Equal(1, Cell(f, 3, "Edited").Value)
                   ' Disc type by A and P; P zeroes a value of 100 or more; Perc stays below 100;
                   ' no value before a type.
                   Type(f, Cell(f, 3, "Disc Value"), "5")
                   Assert.Contains("Select Discount type and then enter value", Ui.Seen)
                   KeyOn(f, Cell(f, 1, "Disc Type"), Keys.A)
                   Assert.Equal("Amount", Cell(f, 1, "Disc Type").Value)
                   Type(f, Cell(f, 1, "Disc Value"), "150")
                   ' Switching from Amount to Perc zeroes 150, because a percentage of 100 or more
                   ' is not kept.
                   KeyOn(f, Cell(f, 1, "Disc Type"), Keys.P)
                   Assert.Equal("Perc", Cell(f, 1, "Disc Type").Value)
                   Assert.Equal(0.0, Cell(f, 1, "Disc Value").Value)
                   Type(f, Cell(f, 1, "Disc Value"), "100")
                   ' Escape after typing 100 leaves the value at 0, so 100 itself is refused under
                   ' Perc; 99.5 just below it is taken.
                   Key(f.GrdMatrix, Keys.Escape)
                   Assert.Equal(0.0, Cell(f, 1, "Disc Value").Value)
                   Type(f, Cell(f, 1, "Disc Value"), "99.5")
                   Assert.Equal(99.5, Cell(f, 1, "Disc Value").Value)
                   ' Delete on a disc type clears it and its value.
                   KeyOn(f, Cell(f, 1, "Disc Type"), Keys.Delete)
                   Assert.Equal("", Cell(f, 1, "Disc Type").Value)
                   Assert.Equal(0.0, Cell(f, 1, "Disc Value").Value)
                   ' Y and N on the two flags.
                   KeyOn(f, Cell(f, 3, "Applies Online"), Keys.Y)
                   KeyOn(f, Cell(f, 3, "Active Status"), Keys.N)
                   Assert.Equal({"Yes", "No"}, {Cell(f, 3, "Applies Online").Value, Cell(f, 3, "Active Status").Value})
                   ' An EAN code already in another row is refused.
                   Ui.Seen.Clear()
                   ' This code is already held by another loaded row, so the edit is refused.
                   Type(f, Cell(f, 3, "Ean code"), "8902000001201")
                   Assert.Equal("Ean code 8902000001201 already available ", Ui.Seen.Single())
                   ' Escape drops the refused text; the cell is then either DBNull or an empty
                   ' string.
                   Key(f.GrdMatrix, Keys.Escape)
                   Assert.True(IsDBNull(Cell(f, 3, "Ean code").Value) OrElse Cell(f, 3, "Ean code").Value = "")
                   ' Copy a rack, paste it on one cell, then on the whole column.
                   KeyOn(f, Cell(f, 0, "Rack"), Keys.Control Or Keys.C)
                   KeyOn(f, Cell(f, 3, "Rack"), Keys.Control Or Keys.V)
                   Assert.Equal("R1", Cell(f, 3, "Rack").Value)
                   KeyOn(f, Cell(f, 0, "Shelf"), Keys.Control Or Keys.C)
                   Ui.Answers.Enqueue("Yes")
                   ' Ctrl+Shift+V pastes on every row of the column once the question is answered
                   ' Yes, whatever row is active.
                   KeyOn(f, Cell(f, 2, "Shelf"), Keys.Control Or Keys.Shift Or Keys.V)
                   Assert.Equal({"S1", "S1", "S1", "S1"}, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells("Shelf").Value))
                   ' Image path: the file chosen in the dialog, by its name.
                   Dim img = IO.Path.Combine(IO.Path.GetTempPath(), "tshirt.JPG")
                   ' An empty file is enough: only its path is handed to the dialog answer.
                   IO.File.WriteAllText(img, "")
                   Ui.AnswerFileDialog("Open", img)
                   f.GrdMatrix.ActiveCell = Cell(f, 2, "Image Path")
                   Dim gridType = GetType(UltraGrid)
                   ' UltraGrid's private lists of visible rows and columns are read by reflection.
                   ' ViewCellDoubleClick takes positions in those lists, not row or column
                   ' indexes.
                   Dim rowsSeen = CType(gridType.GetField("mVisibleRows", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f.GrdMatrix), IList)
                   Dim colsSeen = CType(gridType.GetField("mVisibleCols", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f.GrdMatrix), IList)
                   ' The double click on the image cell opens the file dialog; the cell gets only
                   ' the file name, not the full temp path.
                   gridType.GetMethod("ViewCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.GrdMatrix, {rowsSeen.IndexOf(f.GrdMatrix.Rows(2)), colsSeen.IndexOf(Cell(f, 2, "Image Path").Column)})
                   Ui.Pump()
                   Assert.Equal("tshirt.JPG", Cell(f, 2, "Image Path").Value)
                   Assert.Equal(1, Cell(f, 2, "Edited").Value)
               End Sub)
    End Sub

    <Fact>
    Public Sub DeleteMarksARowUnlessTheItemAppliesOnline()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   Ui.Answers.Enqueue("Yes")
                   ' Delete on any cell of a row asks about the whole combination; Yes sets
                   ' IsDeleted and hides the row instead of removing it.
                   KeyOn(f, Cell(f, 2, "Rack"), Keys.Delete)
                   Assert.Equal("Do you wish to delete this combination ?", Ui.Seen.Last())
                   Assert.Equal(1, Cell(f, 2, "IsDeleted").Value)
                   Assert.True(f.GrdMatrix.Rows(2).Hidden)
                   ' Denim Jeans applies online: no question, nothing marked.
                   Ui.Answers.Enqueue("Yes")
                   PickItem(f, "Denim Jeans", "No")
                   Dim n = Ui.Seen.Count
                   KeyOn(f, Cell(f, 0, "Rack"), Keys.Delete)
                   ' An unchanged message count means that for this item Delete asks nothing and
                   ' marks nothing.
                   Assert.Equal(n, Ui.Seen.Count)
                   Assert.Equal(0, Cell(f, 0, "IsDeleted").Value)
               End Sub)
    End Sub
    <Fact>
    Public Sub SaveWritesTheChangesInOneTransaction()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' This row is removed again by the cleanup below, along with the other sample
                   ' changes.
                   Con.ExecuteQry("INSERT INTO nt_ver_update (VER) VALUES ('7.1')", True, Nothing, 30)
                   PickItem(f, "Classic T-Shirt", "No")
                   Type(f, Cell(f, 0, "Rack"), "R9")
                   Type(f, Cell(f, 3, "Reorder Max Qty"), "5")
                   Type(f, Cell(f, 3, "Ean code"), "8903000000011")
                   Ui.Answers.Enqueue("Yes")
                   KeyOn(f, Cell(f, 2, "Rack"), Keys.Delete)
                   Ui.Answers.Enqueue("Yes")
                   ' F6 asks before saving; the Yes enqueued just above answers it.
                   Key(f, Keys.F6)
                   ' The last two messages are the save question and the confirmation, which is
                   ' padded with 25 spaces.
                   Assert.Equal({"Do you wish to save matrix combinations?", "Details saved" & Space(25)}, Ui.Seen.Skip(Ui.Seen.Count - 2))
                   Assert.Equal("R9", Scalar("SELECT MME_RACK FROM med_matrix_extn WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 201 AND MME_CAT3 = 301"))
                   Assert.Equal(5, CInt(Scalar("SELECT MME_MAX_QTY FROM med_matrix_extn WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 203 AND MME_EANCODE = '8903000000011'")))
                   ' The new EAN code also gets a row in med_matrix_eancode, with a selling rate
                   ' of 0.
                   Assert.Equal(0, CInt(Scalar("SELECT MME_SELLING_RATE FROM med_matrix_eancode WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 203 AND MME_CAT3 = 303 AND MME_EANCODE = '8903000000011'")))
                   ' The row deleted on screen is removed from med_matrix_extn on save.
                   Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM med_matrix_extn WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 202")))
                   ' The row with a selling rate stays in Matrix Vs Eancode.
                   Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM med_matrix_eancode WHERE MME_EANCODE = '8902000001299'")))
                   Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM MED_NOTIFY_TRANS WHERE MNT_NAME = 'MATRIXEXTN' AND MNT_STATUS = 'P'")))
                   ' The screen is cleared for the next item.
                   Assert.Equal(0, f.GrdMatrix.Rows.Count)
                   ' The sample data as it was, for the other tests.
                   For Each q In {"DELETE FROM med_matrix_extn WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 203", "DELETE FROM med_matrix_eancode WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 203",
                                    "UPDATE med_matrix_extn SET MME_RACK = 'R1' WHERE MME_ITEM_CODE = 120", "DELETE FROM nt_ver_update",
                                    "INSERT INTO med_matrix_extn (MME_ITEM_CODE, MME_CAT1, MME_CAT2, MME_CAT3, MME_RACK, MME_SHELF, MME_BOX, MME_MIN_QTY, MME_MAX_QTY, MME_MIN_DAYS, MME_MAX_DAYS, " &
                                    "MME_MIN_VALUE, MME_MAX_VALUE, MME_IMAGE_PATH, MME_DISC_TYPE, MME_DISC_VALUE, MME_EANCODE, MME_HSN_CODE, MME_APPLIES_ONLINE, MME_ACTIVE_STATUS) " &
                                    "VALUES (120, 101, 202, 302, 'R1', 'S2', 'B1', 1, 8, 7, 30, 400, 3000, '', 0, 0, '', '6109', 0, 0)"}
                       Con.ExecuteQry(q, True, Nothing, 30)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveRefusesMinimumsAboveMaximumsAndDuplicateEanCodes()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   ' Each rule pairs a minimum column with its maximum column and the message F6
                   ' must show while the minimum is the greater.
                   Dim rules = {({"Reorder Min Qty", "Reorder Max Qty"}, "Reorder minimum quantity should not be greater than maximum quantity."),
                                ({"Reorder Min Days", "Reorder Max Days"}, "Reorder minimum days should not be greater than maximum days."),
                                ({"Reorder Min Value", "Reorder Max Value"}, "Reorder minimum Value should not be greater than maximum value.")}
                   ' Row 3 starts with the values left when it was loaded, so a minimum of 3 is
                   ' greater than its maximum and the save is refused. The test then sets the
                   ' maximum to 3 as well: equal values pass, and the next F6 reaches the next
                   ' rule. The loop relies on the save checking quantity, then days, then value,
                   ' in that order.
                   For Each rule In rules
                       Type(f, Cell(f, 3, rule.Item1(0)), "3")
                       Key(f, Keys.F6)
                       Assert.Equal(rule.Item2, Ui.Seen.Last())
                       ' A refusal also makes the offending minimum cell the active cell.
                       Assert.Same(Cell(f, 3, rule.Item1(0)), f.GrdMatrix.ActiveCell)
                       Type(f, Cell(f, 3, rule.Item1(1)), "3")
                   Next
                   ' An item's EAN and one with a selling rate in Matrix Vs Eancode: listed, not saved.
                   Type(f, Cell(f, 3, "Ean code"), "8901000000011")
                   Type(f, Cell(f, 0, "Ean code"), "8902000001299")
                   Dim n = Ui.Seen.Count
                   ' With EAN codes already used elsewhere, F6 shows no message at all, not even
                   ' the save question, and opens the DuplicateEancode list instead.
                   Key(f, Keys.F6)
                   Assert.Equal(n, Ui.Seen.Count)
                   Dim dup = Application.OpenForms.OfType(Of DuplicateEancode)().Single()
                   ' The listed rows are sorted before comparing, so the list's own order does not
                   ' matter.
                   Assert.Equal({"8901000000011 101 Item Master", "8902000001299 120 The given eancode is already available in Matrix Vs Eancode."},
                                dup.UltraGrid1.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells(0).Value & " " & r.Cells(1).Value & " " & r.Cells(2).Value).OrderBy(Function(x) x))
                   ' The stored row keeps its EAN code, so nothing was written.
                   Assert.Equal("8902000001201", Scalar("SELECT MME_EANCODE FROM med_matrix_extn WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 201 AND MME_CAT3 = 301"))
                   Assert.True(f.btnUpdate.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportWritesTheGridRowsToAnExcelFile()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Denim Jeans", "No")
                   Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "matrix-export.xls")
                   ' File.Delete does nothing when the file is missing; removing an earlier run's
                   ' file makes the read below check this export.
                   IO.File.Delete(file)
                   Ui.AnswerFileDialog("Save As", file)
                   ' F10 exports; the Save As dialog is answered with the temp path set up above.
                   Key(f, Keys.F10)
                   Using stream = IO.File.OpenRead(file)
                       ' The file is read back as an HSSF workbook, the .xls format, taking its
                       ' first sheet.
                       Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheetAt(0)
                       Assert.Equal("Code", sheet.GetRow(0).GetCell(0).StringCellValue)
                       ' LastRowNum counts from 0, so 3 means the header row plus the item's three
                       ' grid rows.
                       Assert.Equal(3, sheet.LastRowNum)
                       Assert.Equal("R2", sheet.GetRow(1).GetCell(2).StringCellValue)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ClearAndExitAskFirst()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Denim Jeans", "No")
                   ' Clear: No keeps the rows, Yes empties the screen.
                   Ui.Answers.Enqueue("No")
                   ' Answering No keeps all three loaded rows.
                   Key(f, Keys.F7)
                   Assert.Equal(3, f.GrdMatrix.Rows.Count)
                   Ui.Answers.Enqueue("Yes")
                   Key(f, Keys.F7)
                   Assert.Equal({"Do you wish to clear ?", "Do you wish to clear ?"}, Ui.Seen.Skip(Ui.Seen.Count - 2))
                   Assert.Equal(0, f.GrdMatrix.Rows.Count)
                   ' Clearing also empties the item cell of the header, not only the grid.
                   Assert.Equal("", f.GrdHead.Rows(1).Cells(1).Value)
                   ' Exit after an edit: Cancel stays, No leaves without saving.
                   PickItem(f, "Denim Jeans", "No")
                   Type(f, Cell(f, 0, "Box"), "B7")
                   Ui.Answers.Enqueue("Cancel")
                   ' F12 and Escape both leave the screen. After an edit both ask first, and
                   ' Cancel keeps the screen open.
                   Key(f, Keys.F12)
                   Assert.StartsWith("Your changes are not updated..", Ui.Seen.Last())
                   Assert.True(f.Visible)
                   Ui.Answers.Enqueue("No")
                   Key(f, Keys.Escape)
                   Assert.False(f.Visible)
                   ' Leaving with No writes nothing, so the box typed on screen never reaches the
                   ' table.
                   Assert.Equal("B1", Scalar("SELECT MME_BOX FROM med_matrix_extn WHERE MME_ITEM_CODE = 121 AND MME_CAT2 = 202"))
               End Sub)
    End Sub
    <Fact>
    Public Sub ARowStaysEditedWhileAnotherOfItsCellsIsChanged()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   ' Edited follows whether the row's cells differ from the loaded values, not
                   ' just whether it was typed in. After R7, S7 and R1, Shelf still differs, so
                   ' Edited stays 1; once Shelf is back to S1 nothing differs and it drops to 0.
                   Type(f, Cell(f, 0, "Rack"), "R7")
                   Type(f, Cell(f, 0, "Shelf"), "S7")
                   Type(f, Cell(f, 0, "Rack"), "R1")
                   Assert.Equal(1, Cell(f, 0, "Edited").Value)
                   Type(f, Cell(f, 0, "Shelf"), "S1")
                   Assert.Equal(0, Cell(f, 0, "Edited").Value)
               End Sub)
    End Sub

    ' Ctrl+V on cells of two columns: only those of the copied column take the value.
    <Fact>
    Public Sub PasteOnASelectionKeepsToTheCopiedColumn()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   KeyOn(f, Cell(f, 0, "Rack"), Keys.Control Or Keys.C)
                   f.GrdMatrix.ActiveCell = Cell(f, 3, "Rack")
                   ' The selection is cleared first, so exactly these two cells, one Rack and one
                   ' Shelf, are selected when Ctrl+V arrives.
                   f.GrdMatrix.Selected.Cells.Clear()
                   f.GrdMatrix.Selected.Cells.Add(Cell(f, 3, "Rack"))
                   f.GrdMatrix.Selected.Cells.Add(Cell(f, 3, "Shelf"))
                   Key(f.GrdMatrix, Keys.Control Or Keys.V)
                   Assert.Equal("R1", Cell(f, 3, "Rack").Value)
                   ' Shelf keeps its DBNull because the copied value came from the Rack column.
                   Assert.True(IsDBNull(Cell(f, 3, "Shelf").Value))
               End Sub)
    End Sub

    ' Stock whose category code has no category row: the code counts as 0, in its own column.
    <Fact>
    Public Sub StockWithoutACategoryRowLoadsAsCodeZero()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Row ids above 90000 keep these test rows apart, so the Finally can delete
                   ' just them. Both rows have a category code of 0.
                   Con.ExecuteQry("INSERT INTO med_item_dtl (MID_ROW_ID, MID_ITEM_CODE, MID_BARCODEVALUE, MID_CAT1, MID_CAT2, MID_CAT3) VALUES (90001, 122, 'X1', 0, 0, 303), (90002, 120, 'X2', 101, 0, 301)", True, Nothing, 30)
                   Try
                       PickItem(f, "Hoodie", "No")
                       ' The Hoodie's row loads with 0 in Cat2 next to its Cat3 of 303.
                       Assert.Contains({0, 303}, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) {CInt(r.Cells("Cat2").Value), CInt(r.Cells("Cat3").Value)}))
                       ' Rows are on the screen, so this Yes answers the question asked before the
                       ' load question.
                       Ui.Answers.Enqueue("Yes")
                       PickItem(f, "Classic T-Shirt", "No")
                       Assert.Empty(Ui.Seen.Where(Function(m) m.StartsWith("Loading Failed")))
                       Assert.Contains({101, 0, 301}, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) {CInt(r.Cells("Cat1").Value), CInt(r.Cells("Cat2").Value), CInt(r.Cells("Cat3").Value)}))
                   Finally
                       Con.ExecuteQry("DELETE FROM med_item_dtl WHERE MID_ROW_ID > 90000", True, Nothing, 30)
                   End Try
               End Sub)
    End Sub

    ' New combinations: the rows of the lists, each opened by Enter and closed by keys, then Ok;
    ' whether the window has closed after Ok.
    Private Shared Function PickCombinations(ByVal f As frmMatrixExtension, ByVal ParamArray lists As Action(Of UltraGrid)()) As Boolean
        ' closed is set inside the callback, which runs while Key(f, Keys.F3) waits on the modal
        ' window, so it is read only after F3 returns.
        Dim closed As Boolean
        OnWindow("Matrix Extension : New Combinations ",
                 Sub(w)
                     Dim g = GridOf(w)
                     For i = 0 To lists.Length - 1
                         ' A Nothing entry leaves that category row alone, so its list is never
                         ' opened.
                         If lists(i) Is Nothing Then Continue For
                         ' act copies the list's action inside the loop, so each registered
                         ' handler calls the action for its own row.
                         Dim act = lists(i)
                         ' The handler is registered before Enter opens that row's list, matching
                         ' the order in which the lists appear.
                         OnWindow("Select Categories", Sub(l) act(GridOf(l)))
                         g.ActiveCell = g.Rows(i).Cells(1)
                         Key(g, Keys.Enter, False)
                     Next
                     Dim ok = w.Controls.Find("btnOk", True)(0)
                     ok.Select()
                     CType(ok, Button).PerformClick()
                     ' IsDisposed shows whether Ok closed the window by itself. When it did not,
                     ' the window is closed here so that F3 can return.
                     closed = w.IsDisposed
                     If Not closed Then w.Close()
                 End Sub)
        Key(f, Keys.F3)
        Return closed
    End Function

    <Fact>
    Public Sub EnterOnTheCategoryFilterRowChoosesNothing()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Rows start as the four loaded ones; every colour and every size for the one
                   ' brand makes 1 x 3 x 3 = 9, with the loaded rows among them.
                   PickItem(f, "Classic T-Shirt", "No")
                   ' Acme, highlighted; in the colours the filter row: every colour and size.
                   Assert.True(PickCombinations(f, Sub(g) Key(g, Keys.Enter, False),
                                                Sub(g)
                                                    ' The filter row sits above the data rows; Enter
                                                    ' there picks no colour, which leaves every colour
                                                    ' allowed.
                                                    g.ActiveRow = g.Rows.FilterRow
                                                    Key(g, Keys.Enter, False)
                                                End Sub))
                   Assert.Empty(Ui.Seen.Where(Function(m) m.StartsWith("Loading Failed")))
                   Assert.Equal(9, f.GrdMatrix.Rows.Count)
               End Sub)
    End Sub

    ' A brand allowed for the item but without its category row gives no combination.
    <Fact>
    Public Sub TheCombinationsWindowClosesWhenNoneIsBuilt()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' Code 199 is allowed for the item through med_category_dtl_matrix only, and
                   ' the Finally removes it again.
                   Con.ExecuteQry("INSERT INTO med_category_dtl_matrix (MCDM_ITEM_CODE, MCDM_CAT_ANAME, MCDM_CAT_CODE) VALUES (122, 'MIH_CATEGORY_1', 199)", True, Nothing, 30)
                   Try
                       PickItem(f, "Hoodie", "No")
                       ' The brand list is skipped and the colour list gets Enter on its
                       ' highlighted row. With no combination built, Ok still closes the window,
                       ' and the one loaded row is all that remains.
                       Assert.True(PickCombinations(f, Nothing, Sub(g) Key(g, Keys.Enter, False)))
                       Assert.Equal(1, f.GrdMatrix.Rows.Count)
                   Finally
                       Con.ExecuteQry("DELETE FROM med_category_dtl_matrix WHERE MCDM_CAT_CODE = 199", True, Nothing, 30)
                   End Try
               End Sub)
    End Sub

    ' Edited EAN codes found in the item's own rows and in another item's: only the other one is listed.
    <Fact>
    Public Sub SaveListsOnlyOtherItemsEanCodes()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   ' The rack edit makes row 0 an edited row, carrying its own stored EAN code
                   ' into the save check.
                   Type(f, Cell(f, 0, "Rack"), "R7")
                   Type(f, Cell(f, 3, "Ean code"), "8902000001211")
                   ' No answers the save question; the duplicate list already holds only the other
                   ' item's code, row 3's new one.
                   Ui.Answers.Enqueue("No")
                   Key(f, Keys.F6)
                   Dim dup = Application.OpenForms.OfType(Of DuplicateEancode)().Single()
                   Assert.Equal({"8902000001211 121 Matrix Extension"}, dup.UltraGrid1.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells(0).Value & " " & r.Cells(1).Value & " " & r.Cells(2).Value))
               End Sub)
    End Sub

    ' A stored row given its first EAN code: the code gets its row in Matrix Vs Eancode.
    <Fact>
    Public Sub SaveAddsAStoredRowsFirstEanCodeToMatrixVsEancode()
        Ui.Run(Sub()
                   Dim f = Open()
                   PickItem(f, "Classic T-Shirt", "No")
                   ' Row 2 is a stored row with no EAN code yet.
                   Type(f, Cell(f, 2, "Ean code"), "8903000000022")
                   Ui.Answers.Enqueue("Yes")
                   Key(f, Keys.F6)
                   Try
                       Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM med_matrix_eancode WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 202 AND MME_CAT3 = 302 AND MME_EANCODE = '8903000000022'")))
                   Finally
                       ' The cleanup removes the new code from both tables so the sample data is
                       ' as before.
                       Con.ExecuteQry("DELETE FROM med_matrix_eancode WHERE MME_EANCODE = '8903000000022'", True, Nothing, 30)
                       Con.ExecuteQry("UPDATE med_matrix_extn SET MME_EANCODE = '' WHERE MME_ITEM_CODE = 120 AND MME_CAT2 = 202", True, Nothing, 30)
                   End Try
               End Sub)
    End Sub

    ' Main's start guard, with two starts as run.sh makes them: on a copy of mono named TORREVAN, as
    ' Mono names another process after its runtime. Mono writes a process's stacks on SIGQUIT: the
    ' second start waits in the guard's message while the first one runs on.
    <Fact>
    Public Sub SecondStartSaysTheScreenIsAlreadyOpen()
        ' The first start runs on alone; the 3 second sleep gives it time to be running before the
        ' second start reaches the guard.
        Dim first = StartProgram("TESTDB -1 1 PRO RPOS7 1 1 1 1 0 0")
        Threading.Thread.Sleep(3000)
        Dim second = StartProgram("TESTDB -1 1 PRO RPOS7 1 1 1 1 0 0")
        Dim dump As New Text.StringBuilder
        ' Output lines arrive on another thread, so every access to dump is under SyncLock.
        AddHandler second.OutputDataReceived, Sub(s, e)
                                                  SyncLock dump
                                                      dump.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        second.BeginOutputReadLine()
        Try
            ' At most 20 rounds of SIGQUIT, each followed by a wait for the stack to be written,
            ' about 40 seconds in all; the loop stops as soon as the guard's frame shows up.
            For i = 1 To 20
                Threading.Thread.Sleep(1500)
                Diagnostics.Process.Start("kill", "-QUIT " & second.Id).WaitForExit()
                Threading.Thread.Sleep(500)
                SyncLock dump
                    If dump.ToString().Contains("CheckForExistingInstance") Then Exit For
                End SyncLock
            Next
            ' The pattern needs the MsgBox frame with the CheckForExistingInstance frame on the
            ' very next line, so the second start is waiting in the guard's message box.
            Assert.Matches("Interaction\.MsgBox[^\n]*\n[^\n]*modcommon\.CheckForExistingInstance", dump.ToString())
        Finally
            ' Both processes are killed even when the assertion fails, so none outlives the test.
            For Each p In {first, second}
                If Not p.HasExited Then p.Kill()
            Next
        End Try
    End Sub
End Class
