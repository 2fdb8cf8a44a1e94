Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports System.IO.StringReader
Imports System.Net.Mail

Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Event to Handle Grid Displayed Row No
    ''' </summary>
    Private Sub grdData_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdData.AfterRowActivate
        '**************************************************************
        'Class/Method   : grdData_AfterRowActivate
        'Purpose        : Shows number of rows and current row number which corresponds to the displayed row in grid
        'Arguments      : Object Sender, Event args e
        'Return Values  : None
        'Date Created   : 2011/04/18
        '**************************************************************
        Try
            ' With no active row the label keeps its last text.
            If grdData.ActiveRow Is Nothing = False Then
                Dim iCntr As Integer = 0
                Dim iCntr1 As Integer = 0
                ' Index + 1 turns the zero-based row index into a one-based position, so Index 4
                ' shows "5 of N". This path runs only when no filter hides rows and the button
                ' caption is not "Show all".
                If grdData.Rows.Count = grdData.Rows.FilteredInNonGroupByRowCount And btnModifed.Text <> "Show all" Then
                    iCntr = grdData.ActiveRow.Index + 1
                ElseIf grdData.Rows.Count <> grdData.Rows.FilteredInNonGroupByRowCount Then
                    ' Filtered rows keep their grid Index, so the position has to be counted among
                    ' the rows that are still shown.
                    iCntr = 0 'ctr for getting row no for activerow
                    ' An active row with Index -1 matches no data row, so its position stays 0.
                    If grdData.ActiveRow.Index <> -1 Then
                        ' If rows with Index 2, 5 and 9 pass the filter and Index 5 is active, the
                        ' position is 2. If the active row is not among them, the count ends at
                        ' the filtered total.
                        For Each gr_ran As UltraGridRow In grdData.Rows.GetFilteredInNonGroupByRows
                            iCntr = iCntr + 1
                            If grdData.ActiveRow.Index = gr_ran.Index Then
                                Exit For
                            End If
                        Next
                    End If
                ElseIf btnModifed.Text = "Show all" Then
                    ' Rows are hidden here rather than filtered out, so both numbers count only
                    ' rows that are not hidden. If rows 0 to 4 exist, rows 1 and 3 are hidden and
                    ' row 4 is active, the label reads "3 of 3".
                    For Each gr_ran As UltraGridRow In grdData.Rows
                        If gr_ran.Hidden = False Then
                            iCntr1 = iCntr1 + 1
                        End If
                        ' For a hidden active row, the position is the number of visible rows
                        ' before it.
                        If grdData.ActiveRow.Index = gr_ran.Index Then
                            iCntr = iCntr1
                        End If
                    Next
                    lblRowNo.Text = iCntr & " of " & iCntr1
                    ' Leaving here keeps the visible-row total. The label line below would show
                    ' the filtered count instead, and that count includes hidden rows.
                    Exit Sub
                End If
                ' The total is the filtered-in count, not Rows.Count, so it matches what the
                ' filter leaves on screen.
                lblRowNo.Text = iCntr & " of " & grdData.Rows.FilteredInNonGroupByRowCount
            End If
        Catch ex As Exception
            ' The error is logged and not rethrown, so the label can still show the previous row.
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "grdData_AfterRowActivate", False, "")
        End Try

    End Sub
    ''' <summary>
    ''' To Focus the grid control after the value changed in Navigation Combo box
    ''' </summary>
    Private Sub cmbenter_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbenter.ValueChanged
        '**************************************************************
        'Class/Method   : cmbenter_ValueChanged
        'Purpose        : While the navigation combo value changed, Here focus set to grid Control
        'Arguments      : Object Sender, Event args e
        'Return Values  : None
        'Date Created   : 2011/04/18
        '**************************************************************
        If cmbenter.Focused = True Then
            ' Focus moves only when the combo already has it, so a value set from code does not
            ' take focus away from another control.
            grdData.Focus()
        End If
    End Sub
#Region "Help Document"
    'Help button function call
    Public Function GetHelpText() As String
        ' sHelpText starts as Nothing, and VB treats Nothing as an empty string when
        ' concatenating. Chr(13) & Chr(10) ends each line with CR LF.
        Dim sHelpText As String
        sHelpText += " 1.How to Filter records?" & Chr(13) & Chr(10)
        sHelpText += "   The immediate row after column header is Filter Row. Choose the column you want " & Chr(13) & Chr(10)
        sHelpText += " filter by, then type or select from the list of value. By default matching is done with " & Chr(13) & Chr(10)
        sHelpText += " Startswith for text datatype columns and Equals condition for value datatype " & Chr(13) & Chr(10)
        sHelpText += " columns." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 2.How to clear filter?" & Chr(13) & Chr(10)
        sHelpText += "       By just deleting the text will clear the filter.If you have more than one filter " & Chr(13) & Chr(10)
        sHelpText += " column then,by clicking the left most button in Filter row will clear the entire filter " & Chr(13) & Chr(10)
        sHelpText += " conditions." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 3.How to copy and Paste cell value?" & Chr(13) & Chr(10)
        sHelpText += "       Copy and paste will work for column wise only." & Chr(13) & Chr(10)
        sHelpText += " Single Cell:" & Chr(13) & Chr(10)
        sHelpText += "       Set focus to the cell you want to copy and press Control + C keys, then move to " & Chr(13) & Chr(10)
        sHelpText += " the cell and press Control + V keys." & Chr(13) & Chr(10)
        sHelpText += " Multiple Cell" & Chr(13) & Chr(10)
        sHelpText += "       Copy the cell value by Control + C key,then select the cells you want and press " & Chr(13) & Chr(10)
        sHelpText += " Control + V keys." & Chr(13) & Chr(10)
        sHelpText += " Entrie Column" & Chr(13) & Chr(10)
        sHelpText += "       After Copying the cell value, Press Control + Shift + V keys to paste the value " & Chr(13) & Chr(10)
        sHelpText += " in the entire column." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 4.How to undo the change in particular cell value?" & Chr(13) & Chr(10)
        sHelpText += "       Move to the cell you want to undo the changes and Press Control +z or Delete " & Chr(13) & Chr(10)
        sHelpText += " key." & Chr(13) & Chr(10)
        sHelpText += " 5.How to View only Modified Records and All records?" & Chr(13) & Chr(10)
        sHelpText += "       Press Modified button to view only the modified records.Show All button to view " & Chr(13) & Chr(10)
        sHelpText += " all the records." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 6. How to Show/Hide Columns?" & Chr(13) & Chr(10)
        sHelpText += "       Click the Top Left Corner button,it will open all the Shown and hided columns. " & Chr(13) & Chr(10)
        sHelpText += " Check or uncheck to show or hide columns." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 7.How to Column freeze/Pinning?" & Chr(13) & Chr(10)
        sHelpText += "       On each column header there is pin symbol,just pin or unpin the columns." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 8. How to navigate through cells?" & Chr(13) & Chr(10)
        sHelpText += "       When focus is on any cell,On pressing enter key will focus to next cell " & Chr(13) & Chr(10)
        sHelpText += " horizontally or next cell vertically.This can be set at the List box show at bottom of " & Chr(13) & Chr(10)
        sHelpText += " the Bulk update screen." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 9.How to edit the cell?" & Chr(13) & Chr(10)
        sHelpText += " A.Pressing F2 or double click will enter into cell and set the focus to end of " & Chr(13) & Chr(10)
        sHelpText += " the text." & Chr(13) & Chr(10)
        sHelpText += " B.When the cell is in focus,typing will delete the existing text and add the " & Chr(13) & Chr(10)
        sHelpText += " text you typed." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 10.How to indentify the modified cells and rows?" & Chr(13) & Chr(10)
        sHelpText += "       Modified cells text forecolor, set to Blue font and font fact set to Bold" & Chr(13) & Chr(10)
        sHelpText += " Any row has modified cells the rows back color is changed to identify the " & Chr(13) & Chr(10)
        sHelpText += " modified row." & Chr(13) & Chr(10)
        sHelpText += Chr(13) & Chr(10)
        sHelpText += " 11.How to identify Non editable cells and Columns?" & Chr(13) & Chr(10)
        sHelpText += "       Columns that are not editable backcolor are set to Ivory." & Chr(13) & Chr(10)
        Return sHelpText
    End Function 'Event raised by clicking the help button
    ''' <summary>
    ''' To Display Form which contatins help information 
    ''' </summary>
    Private Sub btnhelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnhelp.Click
        '**************************************************************
        'Class/Method   : btnhelp_Click
        'Purpose        : To Display Form which contatins help information 
        'Arguments      : Object Sender, Event args e
        'Return Values  : None
        'Date Created   : 2011/04/18
        '**************************************************************

        'Create a new instance of the form.
        ModWndw = New Form
        ' The help window is centred, fixed at 450 by 400 and kept above other windows while it is
        ' open.
        ModWndw.StartPosition = FormStartPosition.CenterScreen
        ModWndw.MaximizeBox = False
        ModWndw.MinimizeBox = False
        ModWndw.KeyPreview = True
        ModWndw.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        ModWndw.Size = New System.Drawing.Size(450, 400)
        ModWndw.Text = "Help - Master Bulk Update"
        ModWndw.TopMost = True
        'Create and set up the child control.
        Dim textbox1 As System.Windows.Forms.RichTextBox
        textbox1 = New RichTextBox
        textbox1.Dock = DockStyle.Fill
        textbox1.Text = GetHelpText()
        textbox1.ScrollBars = RichTextBoxScrollBars.Vertical
        ModWndw.Controls.Add(textbox1)

        ' Every KeyPress in the help box goes through txtbox_keypress, which overwrites the typed
        ' character.
        AddHandler textbox1.KeyPress, New KeyPressEventHandler(AddressOf txtbox_keypress)

        'Show the Form.
        ModWndw.ShowDialog()
        ModWndw.Dispose()
    End Sub
    ''' <summary>
    ''' This handler is attached only to the help text box. It does not handle keys that raise no
    ''' KeyPress event.
    ''' </summary>
    Public Sub txtbox_keypress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        '**************************************************************
        'Class/Method   : txtbox_keypress
        'Purpose        : While Pressing Key,no action will take place
        'Arguments      : Object Sender, Event args e
        'Return Values  : None
        'Date Created   : 2011/04/18
        '**************************************************************

        e.KeyChar = ""
    End Sub
#End Region

    ''' <summary>
    ''' To update the grid while sorting
    ''' </summary>
    Private Sub grdData_AfterSortChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BandEventArgs) Handles grdData.AfterSortChange
        '**************************************************************
        'Class/Method   : grdData_AfterSortChange
        'Purpose        : While Sorting the grid, ensure the changes are sorting correctly
        'Arguments      : Object Sender, Event args e
        'Return Values  : None
        'Date Created   : 2011/04/18
        '**************************************************************

        Me.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' To update the grid while sorting
    ''' </summary>
    Private Sub grdData_BeforeSortChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeSortChangeEventArgs) Handles grdData.BeforeSortChange
        '**************************************************************
        'Class/Method   : grdData_BeforeSortChange
        'Purpose        : While Sorting the grid, ensure the changes are sorting correctly
        'Arguments      : Object Sender, Event args e
        'Return Values  : None
        'Date Created   : 2011/04/18
        '**************************************************************

        Me.Cursor = Cursors.WaitCursor
    End Sub
    Private Sub grdData_AfterColPosChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterColPosChangedEventArgs) Handles grdData.AfterColPosChanged
        Try
            ' The layout is saved only for RPOS7, and any exception is ignored so that a failed
            ' save does not break column dragging.
            If ProdName = "RPOS7" Then Save_layout()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub btnlayout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If ProdName = "RPOS7" Then
                ' Stored layout rows for this master key are deleted only for RPOS7. Other
                ' products just refresh.
                Con.ExecuteQry("delete from med_grid_layout where mgl_mst_pk =" & MStPk, True, Nothing, 30000)
            End If
            ' RefreshData runs after the delete, so the grid reloads after the stored layout is
            ' gone.
            RefreshData()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "btnlayout_Click", False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Create connection type object
    ''' </summary>
    Private Sub CreateAccObject()
        '**************************************************************
        'Class/Method   : CreateAccObject
        'Purpose        : Selects the Connection dll to Establish connection based on the version selected
        'Arguments      : None
        'Date Created   : 2011/04/18
        '**************************************************************
        AccountsDLL = vbNullString
        Try
            ' AccountsDLL was cleared just above, so a new object is created on every call.
            If AccountsDLL Is Nothing Then
                If ProdName = "RPOS7" Then
                    ' The component name is the product prefix followed by objAP.pAPP_CompileType.
                    ' RPOS7 connects with "RPOS7", while RPOS6 connects with "RPOS".
                    AccountsDLL = CreateObject("AccountsRetail" & objAP.pAPP_CompileType & ".clsGFTAccounts", "")
                    AccountsDLL.TracDBConnection("RPOS7")
                    ' A transaction is opened and is still open when this method returns. For any
                    ' other product name AccountsDLL stays Nothing and no transaction starts.
                    AccountsDLL.Begin_Trans()
                ElseIf ProdName = "RPOS6" Then
                    AccountsDLL = CreateObject("AccountsFNB" & objAP.pAPP_CompileType & ".clsGFTAccounts", "")
                    AccountsDLL.TracDBConnection("RPOS")
                    AccountsDLL.Begin_Trans()
                End If

            End If
        Catch ex As Exception
            ' The message is shown and logged, then the exception is rethrown so the caller does
            ' not go on without the accounts object.
            MsgBox(ex.Message)
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "CreateAccObject", True, "")
            Throw (ex)
        End Try
    End Sub
End Class
