Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Partial Public Class frmMatrixExtension
    Inherits Form

    Private WithEvents ModWndw As Form
    Private WithEvents SubModWndw As Form
    ''' <summary>
    ''' Guards the Activated handler so the grid setup runs only on the first activation; it is set
    ''' in both Catch and Finally, so a failed setup is not retried on later activations.
    ''' </summary>
    Private activatedOnce As Boolean

#Region "Toolfunctions"
    ''' <summary>
    ''' Sizes the progress panel to 60% of the form width, leaving 20% on each side, with its top at
    ''' half the form height. For example, a 1000x600 form gives a 600-wide panel at (200, 300). "E"
    ''' shows it, "D" hides it, and any other value only repositions it.
    ''' </summary>
    Sub EnableDisbaleProgress(ByVal type As String)
        panProgress.Width = Me.Width * 60 / 100
        panProgress.Location = New Point(Me.Width * 20 / 100, (Me.Height * 50 / 100))
        If type = "E" Then
            panProgress.Visible = True
        ElseIf type = "D" Then
            panProgress.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Builds a new tooltip manager on each call and attaches a fixed help text to each of the
    ''' seven toolbar buttons.
    ''' </summary>
    Sub ToolTips()
        Dim toolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager()
        Dim ToolList As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        Dim ToolEdit As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        Dim ToolView As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        Dim ToolUpdate As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        Dim ToolClear As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        Dim ToolExport As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        Dim ToolExit As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo

        ToolList.ToolTipText = "To add more item combinations"
        toolTipManager.SetUltraToolTip(btnFilter, ToolList)
        ToolEdit.ToolTipText = "To list items to edit"
        toolTipManager.SetUltraToolTip(btnedit, ToolEdit)
        ToolView.ToolTipText = "To list the items to view"
        toolTipManager.SetUltraToolTip(btnView, ToolView)
        ToolUpdate.ToolTipText = "To save the changes"
        toolTipManager.SetUltraToolTip(btnUpdate, ToolUpdate)
        ToolClear.ToolTipText = "To clear the loaded items"
        toolTipManager.SetUltraToolTip(BtnClear, ToolClear)
        ToolExport.ToolTipText = "To export the items"
        toolTipManager.SetUltraToolTip(btnExport, ToolExport)
        ToolExit.ToolTipText = "To exit the screen"
        toolTipManager.SetUltraToolTip(Btnexit, ToolExit)
    End Sub

#End Region

#Region "FORM EVENTS"
    ''' <summary>
    ''' Setup runs once: build the header grid, give the matrix grid its empty column layout, then
    ''' attach tooltips. Finally then resizes the form and focuses the header grid whether or not
    ''' the setup succeeded.
    ''' </summary>
    Private Sub frmMatrixExtension_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not activatedOnce Then
            Try
                lblmsg.Text = ""
                mode = ""
                GrdHeader()
                columnHeader()
                ToolTips()
                GoBelow = True
            Catch ex As Exception
                activatedOnce = True
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Matrix Extesion")
                ErrorHandler.WriteErrorLog(ex.Message, True, "frmMatrixExtension", "frmMatrixExtension_Activated", False, "")
            Finally
                activatedOnce = True
                frmMatrixExtension_Resize(sender, e)
                ' Row 1 is the "Select the Item" prompt row added by GrdHeader, so the cursor
                ' lands on the item input.
                GrdHead.ActiveRow = GrdHead.Rows(1)
                GrdHead.ActiveCell = GrdHead.Rows(1).Cells(1)
                GrdHead.ActiveCell.Selected = True
                GrdHead.Select()
                GrdHead.Focus()
            End Try
        End If
    End Sub
#End Region

#Region "GRIDEVENTS"
    ''' <summary>
    ''' The grid is unbound before its source's rows and columns are cleared, and then rebound after
    ''' the new schema and rows are in place.
    ''' </summary>
    Sub GrdHeader()
        GrdHead.DataSource = Nothing
        DtSrcHead.Rows.Clear()
        DtSrcHead.Band.Columns.Clear()
        DtSrcHead.Band.Columns.Add(0, GetType(String))
        DtSrcHead.Band.Columns.Add(1, GetType(String))
        DtSrcHead.Band.Columns.Add(2, GetType(Long))
        ' Row order matters: index 0 is the department prompt and index 1 is the item prompt, and
        ' other code reads them by index.
        DtSrcHead.Rows.Add(True, "Select the Department", "", 0)
        DtSrcHead.Rows.Add(True, "Select the Item", "", 0)
        GrdHead.DataSource = DtSrcHead
    End Sub

    ''' <summary>
    ''' The query's "where 1=2" returns no rows, so only the column names come back. This gives
    ''' GrdMatrix an empty grid with the matrix headers.
    ''' </summary>
    Public Sub columnHeader()
        Dim qry As String = "Select '' [Code],''[Name],''[Rack],''[Shelf],''[Box],''[Reorder Min Qty],''[ Reorder Max Qty]," _
                        & "''[Reorder Min Days],''[Reorder Max Days],''[Reorder Min value],''[Reorder Max Value],''[Disc Type],''[Disc Value]," _
                        & "''[HSN code],''[Applies Online],''[Eancode],''[Image Path],''[Active Status]  where 1=2 "

        Dim dt As DataTable = Con.GetDataTable(qry, Nothing)
        GrdMatrix.DataSource = dt
        ' This resets the item row's second and third cells and depends on GrdHeader having
        ' already created that row.
        GrdHead.Rows(1).Cells(1).Value = ""
        GrdHead.Rows(1).Cells(2).Value = 0
        DtMatrix.Clear()
        lblRowNo.Text = ""
    End Sub


#End Region

End Class
