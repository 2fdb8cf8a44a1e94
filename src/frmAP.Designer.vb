<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAP
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblmsg = New Infragistics.Win.Misc.UltraLabel()
        Me.btnAP = New Infragistics.Win.Misc.UltraButton()
        Me.btnOthers = New Infragistics.Win.Misc.UltraButton()
        Me.SuspendLayout()
        '
        'lblmsg
        '
        Me.lblmsg.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmsg.Location = New System.Drawing.Point(12, 15)
        Me.lblmsg.Name = "lblmsg"
        Me.lblmsg.Size = New System.Drawing.Size(290, 20)
        Me.lblmsg.TabIndex = 2
        Me.lblmsg.Text = "Select the items to load"
        '
        'btnAP
        '
        Me.btnAP.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2010Button
        Me.btnAP.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAP.Location = New System.Drawing.Point(12, 45)
        Me.btnAP.Name = "btnAP"
        Me.btnAP.Size = New System.Drawing.Size(140, 41)
        Me.btnAP.TabIndex = 0
        Me.btnAP.Text = "&AP Items"
        '
        'btnOthers
        '
        Me.btnOthers.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2010Button
        Me.btnOthers.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOthers.Location = New System.Drawing.Point(162, 45)
        Me.btnOthers.Name = "btnOthers"
        Me.btnOthers.Size = New System.Drawing.Size(140, 41)
        Me.btnOthers.TabIndex = 1
        Me.btnOthers.Text = "&Other Items"
        '
        'frmAP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(314, 98)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOthers)
        Me.Controls.Add(Me.btnAP)
        Me.Controls.Add(Me.lblmsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmAP"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MELLANIA Bulk Update"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblmsg As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnAP As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnOthers As Infragistics.Win.Misc.UltraButton
End Class
