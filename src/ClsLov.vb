' Shows a borderless, always-on-top popup that runs a query, lists its rows in a grid and lets the
' user narrow them by typing, then returns the chosen row as text in the public res field. A
' caller invokes one of the ShowLov overloads, which loads the table and binds it, firing
' Grd_InitializeLayout to style and hide columns. It then picks the filter column and blocks in
' ShowDialog until a key or double-click handler calls WriteResult and closes the form. Typing in
' the filter box drives a StartsWith filter on one grid column, and Ctrl opens a column list that
' switches that column and the sort. In multi-select mode the Select checkbox column is toggled
' with Space and the marked rows are returned.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinGrid
Imports ColumnStyle = Infragistics.Win.UltraWinGrid.ColumnStyle
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors

Public Class ClsLOV
    Private Frm As Form
    Private GrdMain As UltraGrid
    Private TxtFilter As UltraTextEditor
    Private ColList As CheckedListBox
    Private LblHdr As UltraLabel
    Private LblRowCount As UltraLabel
    Private ParentForm As Form
    Private LovTitle As String
    Public res As String
    ''' <summary>
    ''' Index of the grid column that the filter box text is matched against; set by ShowLov and
    ''' changed through the column list.
    ''' </summary>
    Private FilterColindex As Int16 = 0
    Private FilterColName As String
    ''' <summary>
    ''' Comma-separated column keys to hide, read by Grd_InitializeLayout.
    ''' </summary>
    Private HiddenCols As String
    Private IsmultiSelect As Boolean
    Private IsValidating As Boolean
    Private DtRes As DataTable

    Public Sub New()
        Frm = New Form

        Frm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Frm.ControlBox = False
        Frm.TopMost = True
        Frm.StartPosition = Windows.Forms.FormStartPosition.Manual
        Frm.ShowInTaskbar = False
        Frm.ShowIcon = False
        ' KeyPreview lets Form_KeyDown see Escape, Alt+F4 and Ctrl before the focused control's
        ' own handler.
        Frm.KeyPreview = True

        Frm.AutoSize = True
        Frm.BackColor = Color.White


        ' With AutoSize the form grows and shrinks to fit its controls, so its width follows the
        ' 400-pixel grid, and Form_load then stretches the header and filter box to that width.
        Frm.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink

        AddHandler Frm.Load, AddressOf Form_load
        AddHandler Frm.KeyDown, AddressOf Form_KeyDown
        'FORMATTED TITLE BAR
        LblHdr = New UltraLabel

        LblHdr.Text = ""
        LblHdr.Font = New Font("Verdana", 10, FontStyle.Bold)
        LblHdr.Appearance.TextHAlign = HAlign.Left
        LblHdr.Appearance.BackColor = Color.White
        Frm.Controls.Add(LblHdr)


        'FILTER TEXT BOX
        TxtFilter = New UltraTextEditor
        TxtFilter.Name = "TxtFilter"
        TxtFilter.Text = ""
        TxtFilter.BorderStyle = UIElementBorderStyle.Dotted
        TxtFilter.UseFlatMode = DefaultableBoolean.True
        TxtFilter.Font = New Font("Verdana", 10, FontStyle.Regular)
        TxtFilter.Location = New Point(0, 15)


        AddHandler TxtFilter.TextChanged, AddressOf Txt_changed
        AddHandler TxtFilter.KeyDown, AddressOf Txt_keydown
        Frm.Controls.Add(TxtFilter)

        GrdMain = New UltraGrid
        GrdMain.Name = "GrdMain"
        GrdMain.Size = New Size(400, 440)
        AddHandler GrdMain.KeyDown, AddressOf Grd_keydown
        AddHandler GrdMain.DoubleClickRow, AddressOf Grd_DoubleClickRow
        AddHandler GrdMain.AfterRowActivate, AddressOf Grd_AfterRowActivate
        AddHandler GrdMain.InitializeLayout, AddressOf Grd_InitializeLayout
        Frm.Controls.Add(GrdMain)

        ' Column picker, hidden until ShowColList toggles it; it lists column keys so the user can
        ' choose the filter and sort column.
        ColList = New CheckedListBox
        ColList.Visible = False
        ColList.Font = New Font("Verdana", 10, FontStyle.Regular)
        ColList.SelectionMode = SelectionMode.One
        ColList.Width = 200
        ColList.SelectionMode = SelectionMode.One
        AddHandler ColList.KeyDown, AddressOf ColList_KeyDown
        AddHandler ColList.Leave, AddressOf ColList_Leave
        Frm.Controls.Add(ColList)


    End Sub
    Public Sub SetAsSeelcted(ByVal SelectedCodes As String, ByVal Maincolumn As String)
        Dim CdsAry() As String
        Dim I As Int32


        If GrdMain.Rows.Count > 0 Then
            CdsAry = SelectedCodes.Split(",")

            For I = 0 To CdsAry.Length - 1
            Next
        End If

    End Sub

    Public Sub ShowLov(ByVal qry As String, ByVal parent As Form, ByVal Title As String, Optional ByVal HiddenColIndex As String = "", Optional ByVal MultiSelect As Boolean = False, Optional ByVal SelectedCodes As String = "", Optional ByVal MainColumn As String = "")
        Dim I As Int32
        ' A missing or empty result shows a message and returns without showing the form, leaving
        ' res as it was.
        DtRes = Con.GetDataTable(qry, Nothing)
        If DtRes Is Nothing OrElse DtRes.Rows.Count = 0 Then
            MsgBox("No records found" & Space(20))
            Exit Sub
        End If

        ' HiddenCols must be set before DataSource, because binding raises InitializeLayout, which
        ' reads it to hide columns.
        HiddenCols = HiddenColIndex
        IsmultiSelect = MultiSelect
        GrdMain.DataSource = DtRes
        ParentForm = parent
        ' Index 1 is only a fallback: the loop below replaces it with the first visible column
        ' other than Select whenever one exists.
        If IsmultiSelect Then
            FilterColindex = 1
        End If


        ' Runs after binding, so the Hidden flags set in Grd_InitializeLayout are already applied.
        For I = 0 To GrdMain.DisplayLayout.Bands(0).Columns.Count - 1
            If GrdMain.DisplayLayout.Bands(0).Columns(I).Hidden = False And GrdMain.DisplayLayout.Bands(0).Columns(I).Key <> "Select" Then
                FilterColindex = GrdMain.DisplayLayout.Bands(0).Columns(I).Index
                Exit For
            End If
        Next

        If Title <> "" Then
            LovTitle = Title
            LblHdr.Text = Title
        End If
        ' Blocks until a handler closes the form; disposing it afterwards means this instance
        ' cannot show the lookup again.
        Frm.ShowDialog()
        Frm.Dispose()


    End Sub
    ''' <summary>
    ''' Same flow as the overload above, but places the popup by a FormStartPosition instead of next
    ''' to a parent form.
    ''' </summary>
    Public Sub ShowLov(ByVal qry As String, ByVal location As FormStartPosition, ByVal Title As String, Optional ByVal HiddenColIndex As String = "", Optional ByVal MultiSelect As Boolean = False, Optional ByVal SelectedCodes As String = "", Optional ByVal MainColumn As String = "")
        Dim I As Int32
        DtRes = Con.GetDataTable(qry, Nothing)
        If DtRes Is Nothing OrElse DtRes.Rows.Count = 0 Then
            MsgBox("No records found" & Space(20))
            Exit Sub
        End If
        HiddenCols = HiddenColIndex
        IsmultiSelect = MultiSelect
        GrdMain.DataSource = DtRes
        ' ParentForm is not set here, so on a fresh instance Form_load leaves the location to this
        ' StartPosition.
        Frm.StartPosition = location
        If IsmultiSelect Then
            FilterColindex = 1
        End If


        For I = 0 To GrdMain.DisplayLayout.Bands(0).Columns.Count - 1
            If GrdMain.DisplayLayout.Bands(0).Columns(I).Hidden = False And GrdMain.DisplayLayout.Bands(0).Columns(I).Key <> "Select" Then
                FilterColindex = GrdMain.DisplayLayout.Bands(0).Columns(I).Index
                Exit For
            End If
        Next

        If Title <> "" Then
            LovTitle = Title
            LblHdr.Text = Title
        End If
        Frm.ShowDialog()
        Frm.Dispose()

    End Sub

    'If The User Selects Any Row Then The Select Button Is Clicked Then Control Comes Here
    'Return The Selected Value As Design
    Public Sub WriteResult(ByVal rw As UltraGridRow)
        Dim I As Int16
        Dim SelectCell As UltraGridCell
        Dim Cell As UltraGridCell
        Dim RowValue As Double
        res = ""
        ' In multi-select mode the rw argument is ignored: every grid row whose Select cell text
        ' converts to 1 is written, whatever row is active.
        If IsmultiSelect Then
            For Each rw In GrdMain.Rows
                RowValue = rw.Cells("Select").Text
                If RowValue = 1 Then
                    If res <> "" Then
                        res = res & "GFT~~GFT"
                    End If
                    ' Every cell of a marked row is written, hidden ones included; e.g. rows with
                    ' cells X,Y and Z,W give "XGFT@@GFTYGFT~~GFTZGFT@@GFTW".
                    I = 0
                    For Each SelectCell In rw.Cells
                        If I <> 0 Then
                            res = res & "GFT@@GFT"
                        End If
                        res = res & SelectCell.Text
                        I = I + 1
                    Next

                End If
            Next
        Else

            ' Single selection writes each cell of the given row in column order, with the same
            ' cell separator.
            For Each Cell In rw.Cells
                If res <> "" Then
                    res = res & "GFT@@GFT"
                End If
                res = res & Cell.Text
            Next
        End If
    End Sub

    Public Sub ShowColList()
        ' Each call toggles the list, so a second call only hides it.
        ColList.Visible = Not ColList.Visible
        If ColList.Visible Then
            Dim Coll As UltraGridColumn
            ColList.Items.Clear()
            For Each Coll In GrdMain.DisplayLayout.Bands(0).Columns
                If Coll.Hidden = False And Coll.Key <> "Select" Then
                    ' Only visible, non-Select columns are listed, and the current filter column
                    ' starts checked.
                    ColList.Items.Add(Coll.Key, IIf(Coll.Key = GrdMain.DisplayLayout.Bands(0).Columns(FilterColindex).Key, True, False))
                    ' Centres the list horizontally with its bottom just above the form's vertical
                    ' middle; the position is the same for every item.
                    ColList.Location = New Point(Frm.Width / 2 - ColList.Width / 2, Frm.Height / 2 - ColList.Height - 2)
                    ColList.BringToFront()
                End If
            Next

            ' Highlights the checked filter column, falling back to the first item.
            If ColList.CheckedItems.Count > 0 Then
                ColList.SelectedItem = ColList.CheckedItems(0)
            Else
                ColList.SelectedIndex = 0
            End If
            ColList.Focus()
        End If

    End Sub

    Public Sub MarkUnMark()
        If GrdMain.ActiveRow IsNot Nothing Then
            ' The filter row holds no data, so it is never marked.
            If Not GrdMain.ActiveRow Is GrdMain.Rows.FilterRow Then
                If GrdMain.ActiveRow.Cells("Select").Value = 1 Then
                    GrdMain.ActiveRow.Cells("Select").Value = 0
                Else
                    GrdMain.ActiveRow.Cells("Select").Value = 1
                End If
                ' UpdateData commits the toggled value to the bound table.
                GrdMain.UpdateData()
            End If
        End If
    End Sub

    Private Sub Form_load(ByVal sender As Object, ByVal e As EventArgs)
        LblHdr.Location = New Point(0, 0)
        LblHdr.Width = Frm.Width
        ' Stacks header, filter box and grid top to bottom at the form's full width.
        TxtFilter.Location = New Point(0, LblHdr.Height + 1)
        TxtFilter.Width = Frm.Width
        GrdMain.Location = New Point(0, TxtFilter.Location.Y + TxtFilter.Height)
        GrdMain.Width = Frm.Width
        If ParentForm IsNot Nothing Then
            ' Placed from the parent's size only, e.g. a 1024×768 parent and a 402×480 popup give
            ' (621, 283).
            Frm.Location = New Point(ParentForm.Width - Frm.Width - 1, ParentForm.Height - Frm.Height - 5)
        End If


    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Escape first closes an open column list; only a second Escape cancels the lookup with an
        ' empty res.
        If e.KeyCode = Keys.Escape Then
            If ColList.Visible Then
                ColList.Visible = False
                TxtFilter.Focus()
            Else
                res = ""
                Frm.Close()
            End If
        ElseIf e.Alt = True And e.KeyCode = Keys.F4 Then
            ' Alt+F4 is swallowed, so the popup closes only through the lookup keys.
            e.SuppressKeyPress = True
        ElseIf e.Control = True And e.Shift = False Then
            ShowColList()
        End If

    End Sub

    Private Sub Txt_changed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            GrdMain.BeginUpdate()
            ' The previous condition is cleared, so the filter holds only the current text.
            GrdMain.Rows.ColumnFilters(FilterColindex).ClearFilterConditions()
            GrdMain.Rows.ColumnFilters(FilterColindex).FilterConditions.Add(FilterComparisionOperator.StartsWith, TxtFilter.Text)
            ' When rows still match, the filter row becomes active and enters edit mode, which
            ' also sets the header to "0 of" the total.
            If (GrdMain.Rows.FilteredInRowCount > 0) Then
                GrdMain.ActiveRow = GrdMain.Rows.FilterRow
                GrdMain.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
            Else
                ' With no match the last character is dropped; that edit raises TextChanged again
                ' and refilters on the shorter text, so a character that matches nothing is
                ' rejected. Exceptions here are swallowed.
                TxtFilter.Text = TxtFilter.Text.Substring(0, TxtFilter.Text.Length - 1)
                TxtFilter.SelectionStart = TxtFilter.Text.Length
            End If
        Catch ex As Exception
            'Do Nothing
        Finally
            ' EndUpdate runs only while an update is pending, so the grid repaints even when
            ' filtering throws.
            If (GrdMain.IsUpdating) Then
                GrdMain.EndUpdate()
            End If
        End Try


    End Sub

    Private Sub Txt_keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Enter accepts the active row and closes the form, which ends ShowDialog in ShowLov.
        If e.KeyCode = Keys.Enter Then
            If GrdMain.ActiveRow IsNot Nothing Then
                WriteResult(GrdMain.ActiveRow)
                Frm.Visible = False
                Frm.Close()

            End If
        ElseIf e.KeyCode = Keys.Down Then
            ' Arrow and page keys move the grid's active cell while focus returns to the filter
            ' box, so typing continues.
            GrdMain.PerformAction(UltraGridAction.BelowCell)
            TxtFilter.Focus()
        ElseIf e.KeyCode = Keys.Up Then
            GrdMain.PerformAction(UltraGridAction.AboveCell)
            TxtFilter.Focus()
        ElseIf e.KeyCode = Keys.PageDown Then
            GrdMain.PerformAction(UltraGridAction.PageDownCell)
            TxtFilter.Focus()
        ElseIf e.KeyCode = Keys.PageUp Then
            GrdMain.PerformAction(UltraGridAction.PageUpCell)
            TxtFilter.Focus()
        ElseIf e.KeyCode = Keys.Escape Then
            res = ""
            Frm.Close()
        ElseIf e.KeyCode = Keys.Space And IsmultiSelect Then
            'WE Cannot Do Row Marking Like In WinClient
            GrdMain.BeginUpdate()
            ' Space is first tried as part of the filter text: if the text plus a space still
            ' matches rows, the space is typed into the box.
            GrdMain.Rows.ColumnFilters(FilterColindex).ClearFilterConditions()
            GrdMain.Rows.ColumnFilters(FilterColindex).FilterConditions.Add(FilterComparisionOperator.StartsWith, TxtFilter.Text & " ")
            If (GrdMain.Rows.FilteredInRowCount > 0) Then
                TxtFilter.Text = TxtFilter.Text & " "
                GrdMain.ActiveRow = GrdMain.Rows.FilterRow
                GrdMain.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
                e.SuppressKeyPress = True
                GrdMain.EndUpdate()
            Else
                ' Otherwise the grid filter is cleared while the box text stays, and Space toggles
                ' the mark on the active row; the key press is suppressed in both branches.
                GrdMain.Rows.ColumnFilters(FilterColindex).ClearFilterConditions()
                MarkUnMark()
                GrdMain.EndUpdate()
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    Private Sub Grd_InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
        ' FormatGridLayout is called with fixed flags before the settings below override click
        ' behaviour.
        FormatGridLayout(GrdMain, False, True, True, False, False, True, False, False, False, False)
        GrdMain.DisplayLayout.Override.CellClickAction = CellClickAction.EditAndSelectText
        ' The Select column is present only when the query returns one; it is drawn as a checkbox
        ' for marking rows.
        If GrdMain.DisplayLayout.Bands(0).Columns.Exists("Select") Then
            GrdMain.DisplayLayout.Bands(0).Columns("Select").Style = ColumnStyle.CheckBox
        End If


        If HiddenCols <> "" Then
            Dim I As Int32
            Dim Arr() As String
            ' Each comma-separated entry is used as a column key, e.g. "Id,Code" hides columns Id
            ' and Code.
            If HiddenCols.Split(",").Length > 1 Then
                Arr = HiddenCols.Split(",")
                For I = 0 To HiddenCols.Split(",").Length - 1
                    GrdMain.DisplayLayout.Bands(0).Columns(Arr(I)).Hidden = True
                Next
            Else
                GrdMain.DisplayLayout.Bands(0).Columns(HiddenCols).Hidden = True
            End If
        End If
    End Sub
    Public Sub Grd_keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If GrdMain.ActiveRow IsNot Nothing Then
                WriteResult(GrdMain.ActiveRow)
                Frm.Visible = False
                Frm.Close()

            End If
        ElseIf e.KeyCode = Keys.Escape Then
            res = ""
            Frm.Close()
        ElseIf e.KeyCode = Keys.Space And IsmultiSelect Then
            MarkUnMark()
            e.Handled = True
        End If
    End Sub

    Private Sub Grd_DoubleClickRow(ByVal sender As Object, ByVal e As DoubleClickRowEventArgs)
        If GrdMain.ActiveRow IsNot Nothing Then
            WriteResult(GrdMain.ActiveRow)
            Frm.Visible = False
            Frm.Close()

        End If
    End Sub
    Private Sub Grd_AfterRowActivate(ByVal sender As Object, ByVal e As EventArgs)
        If GrdMain.ActiveRow IsNot Nothing Then
            If GrdMain.ActiveRow Is GrdMain.Rows.FilterRow Then
                ' Header shows the title, 20 spaces and the position, e.g. the third of 50 rows
                ' reads "3 of 50"; the filter row shows 0.
                LblHdr.Text = LovTitle & Space(20) & "0" & " of " & GrdMain.Rows.Count
            Else
                LblHdr.Text = LovTitle & Space(20) & GrdMain.ActiveRow.Index + 1 & " of " & GrdMain.Rows.Count
            End If
        End If
    End Sub
    Private Sub ColList_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim lstSender As CheckedListBox
        Dim I As Int32
        Try
            lstSender = CType(sender, CheckedListBox)
            If e.KeyCode = Keys.Enter Then
                GrdMain.BeginUpdate()
                ' The list holds only the shown columns, so the chosen key gives the grid column.
                FilterColindex = GrdMain.DisplayLayout.Bands(0).Columns(lstSender.SelectedItem.ToString).Index
                ' A column not yet sorted is added with True; choosing the sorted column again
                ' removes the sorts on every listed column and re-adds it with the opposite flag,
                ' so repeated Enter flips direction. Sorts on hidden columns are not listed and
                ' stay.
                If GrdMain.DisplayLayout.Bands(0).SortedColumns.IndexOf(lstSender.SelectedItem.ToString) = -1 Then
                    GrdMain.DisplayLayout.Bands(0).SortedColumns.Add(lstSender.SelectedItem.ToString, True)
                Else
                    If GrdMain.DisplayLayout.Bands(0).SortedColumns(lstSender.SelectedItem.ToString).SortIndicator = SortIndicator.Ascending Then
                        For I = 0 To lstSender.Items.Count - 1
                            If GrdMain.DisplayLayout.Bands(0).SortedColumns.IndexOf(lstSender.Items(I).ToString) <> -1 Then
                                GrdMain.DisplayLayout.Bands(0).SortedColumns.Remove(lstSender.Items(I).ToString)
                            End If
                        Next
                        GrdMain.DisplayLayout.Bands(0).SortedColumns.Add(lstSender.SelectedItem.ToString, True)
                    Else
                        For I = 0 To lstSender.Items.Count - 1
                            If GrdMain.DisplayLayout.Bands(0).SortedColumns.IndexOf(lstSender.Items(I).ToString) <> -1 Then
                                GrdMain.DisplayLayout.Bands(0).SortedColumns.Remove(lstSender.Items(I).ToString)
                            End If
                        Next
                        GrdMain.DisplayLayout.Bands(0).SortedColumns.Add(lstSender.SelectedItem.ToString, False)
                    End If
                End If
                ' Enter and Escape both hide the list and return focus to the filter box.
                lstSender.SendToBack()
                lstSender.Visible = False
                TxtFilter.Focus()
            ElseIf e.KeyCode = Keys.Escape Then
                lstSender.SendToBack()
                lstSender.Visible = False
                TxtFilter.Focus()
            End If
        Catch ex As Exception
        Finally
            ' The guard is needed because BeginUpdate runs only for Enter.
            If (GrdMain.IsUpdating) Then
                GrdMain.EndUpdate()
            End If
        End Try


    End Sub
    Private Sub ColList_Leave(ByVal sender As Object, ByVal e As EventArgs)
        ' Losing focus hides the list without changing the filter column or the sort.
        If ColList.Visible = True Then
            ColList.SendToBack()
            ColList.Visible = False
        End If
    End Sub
End Class
