' Sets up a maximized form showing a centered white loading label with UltraPanel1 hidden, marks
' formloaded, then runs the Activated handler directly; any failure is reported, logged and ends
' the program.
Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.WindowState = FormWindowState.Maximized
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.UltraPanel1.Visible = False
            ' Position comes from the form's current size and the label's current size, e.g. form
            ' width 1024 and label width 100 give x = 462.
            lblloadmsg.SetBounds(CInt(Me.Width / 2 - (lblloadmsg.Width / 2)), CInt(Me.Height / 2 - (lblloadmsg.Height / 2)), 255, 23)
            lblloadmsg.Text = "Loading, please wait..."
            lblloadmsg.Font = New Drawing.Font("Verdana", 14, FontStyle.Bold)
            lblloadmsg.ForeColor = Color.White
            lblloadmsg.Visible = True
            lblloadmsg.Show()
            ' Refresh paints the label immediately, so it shows before the Activated work runs.
            lblloadmsg.Refresh()
            formloaded = True
            Me.frmUpdate_Activated(sender, e)
        Catch ex As Exception
            MsgBox("Loading Failed" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            ' After the message and log, End stops the whole application.
            WriteErrorLog(ex.Message, True, "frmUpdate", "frmUpdate_Load", False, "")
            End
        End Try
    End Sub
End Class
