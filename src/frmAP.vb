''' <summary>
''' Shown before the item master of vertical 44 loads under RPOS7. The choice sets showOnlyApitem,
''' which QueryBuilder reads: AP items are the codes below 500000, the others those above.
''' </summary>
Public Class frmAP

    Private Sub btnAP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAP.Click
        showOnlyApitem = True
        Close()
    End Sub

    Private Sub btnOthers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOthers.Click
        showOnlyApitem = False
        Close()
    End Sub
End Class
