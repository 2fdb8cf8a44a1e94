' Stand-in for the accounts COM component that the Bulk Update's Save creates by ProgId
' ("AccountsRetail" / "AccountsFNB" & pAPP_CompileType & ".clsGFTAccounts") for the customer and
' distributor masters. A plain stand-in: it keeps the ledger edits of its open transaction.
Namespace AccountsRetailStd
    Public Class clsGFTAccounts
        Public Ledgers As New List(Of Object())
        Public Committed As New List(Of Object())

        Public Sub TracDBConnection(ByVal ProdName As String)
        End Sub

        Public Sub Begin_Trans()
            Ledgers.Clear()
        End Sub

        ' The arguments are positional as the caller sends them: 4th the ledger code, 5th its name.
        Public Function ModifyLedger(ParamArray args() As Object) As String
            If args.Length < 5 OrElse Val(args(3)) = 0 OrElse Trim(args(4) & "") = "" Then
                Return "Ledger code and name are required"
            End If
            Ledgers.Add(args)
            Return "OK"
        End Function

        Public Sub Commit_Trans()
            Committed.AddRange(Ledgers)
            Ledgers.Clear()
        End Sub

        Public Sub Rollback_Trans()
            Ledgers.Clear()
        End Sub
    End Class
End Namespace

Namespace AccountsFNBStd
    Public Class clsGFTAccounts
        Inherits AccountsRetailStd.clsGFTAccounts
    End Class
End Namespace
