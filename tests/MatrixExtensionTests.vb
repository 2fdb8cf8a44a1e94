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

    Private Shared Sub Raise(ByVal target As Control, ByVal name As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ' A key on a grid, as its view receives it; a key on the screen, as its KeyPreview sees it first.
    ' In a modal window no pumping follows: that would take the message that ends the window's loop.
    Private Shared Sub Key(ByVal g As UltraGrid, ByVal k As Keys, Optional ByVal pump As Boolean = True)
        Raise(g.Controls(0), "OnKeyDown", New KeyEventArgs(k))
        If pump Then Ui.Pump()
    End Sub

    Private Shared Sub Key(ByVal f As Form, ByVal k As Keys)
        Raise(f, "OnKeyDown", New KeyEventArgs(k))
        Ui.Pump()
    End Sub

    ' Runs act on the window titled title once it is open, as a user works in a modal window.
    Private Shared Sub OnWindow(ByVal title As String, ByVal act As Action(Of Form))
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim w = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Text = title AndAlso x.Visible)
                               If w Is Nothing Then Return
                               t.Stop()
                               act(w)
                           End Sub
        t.Start()
    End Sub

    Private Shared Function GridOf(ByVal w As Control) As UltraGrid
        For Each c As Control In w.Controls
            If TypeOf c Is UltraGrid Then Return c
            Dim g = GridOf(c)
            If g IsNot Nothing Then Return g
        Next
        Return Nothing
    End Function

    ' In a pop-up list: the row whose column col shows text, then Enter.
    Private Shared Sub Choose(ByVal w As Form, ByVal col As Integer, ByVal text As String)
        Dim g = GridOf(w)
        g.ActiveRow = g.Rows.Cast(Of UltraGridRow)().First(Function(r) CStr(r.Cells(col).Value) = text)
        Key(g, Keys.Enter, False)
    End Sub

    ' Enter on the item row of the header opens the item list; the item is chosen there and the
    ' load question answered with answer.
    Private Shared Sub PickItem(ByVal f As frmMatrixExtension, ByVal name As String, ByVal answer As String)
        OnWindow("Matrix Extension - New", Sub(w) Choose(w, 1, name))
        Ui.Answers.Enqueue(answer)
        f.GrdHead.ActiveRow = f.GrdHead.Rows(1)
        Key(f.GrdHead, Keys.Enter)
        Ui.Pump(10)
    End Sub

    Private Shared Function Scalar(ByVal sql As String) As Object
        Return Con.GetValueFromTbl(sql, True, Nothing, 30)
    End Function

    Private Shared Function Names(ByVal f As frmMatrixExtension) As List(Of String)
        Return f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) CStr(r.Cells("Name").Value).Replace(vbCrLf, "|").Replace(vbLf, "|")).ToList()
    End Function

    <Fact>
    Public Sub DepartmentAndItemAreChosenFromTheirLists()
        Ui.Run(Sub()
                   Dim f = Open()
                   Assert.Equal("General Store", f.GrdHead.Rows(0).Cells(1).Value)
                   OnWindow("Matrix Extension - Select Department", Sub(w) Choose(w, 0, "Footwear"))
                   f.GrdHead.ActiveRow = f.GrdHead.Rows(0)
                   Key(f.GrdHead, Keys.Enter)
                   Assert.Equal(2, CInt(f.GrdHead.Rows(0).Cells(2).Value))
                   Assert.Same(f.GrdHead.Rows(1), f.GrdHead.ActiveRow)
                   PickItem(f, "Running Shoe", "No")
                   Assert.Equal("Running Shoe", f.GrdHead.Rows(1).Cells(1).Value)
                   Assert.Equal(130, CInt(f.GrdHead.Rows(1).Cells(2).Value))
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
                   Assert.Equal({0, 0, 0, 1}, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Select(Function(r) CInt(r.Cells("IsNewRow").Value)))
                   Assert.Equal("Perc", f.GrdMatrix.Rows(0).Cells("Disc Type").Value)
                   ' Cancel: every combination of the allowed values, 1 x 3 x 3.
                   Ui.Answers.Enqueue("Yes")
                   PickItem(f, "Classic T-Shirt", "Cancel")
                   Assert.Equal(9, f.GrdMatrix.Rows.Count)
                   Assert.Equal(3, f.GrdMatrix.Rows.Cast(Of UltraGridRow)().Count(Function(r) CInt(r.Cells("IsNewRow").Value) = 0))
               End Sub)
    End Sub
End Class
