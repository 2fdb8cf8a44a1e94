<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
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

    Friend WithEvents grdData As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents btnClear As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnUpdate As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnexit As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraPanel2 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraPanel3 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents lblenter As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cmbenter As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents btnModifed As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ProgBar As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents lblRowNo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnhelp As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblloadmsg As System.Windows.Forms.Label
    Friend WithEvents btnresetui As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnsaveui As Infragistics.Win.Misc.UltraButton
End Class
