' Stand-in for the application-properties COM component that InitApplicationPrep creates by
' ProgId ("AppProp" & forms & CompanyName & ".clsInit"). A plain stand-in: it holds the company
' name and compile type and keeps the dealer details it is given; no dealership, no partner.
Namespace AppPropRetailEvvevo
    Public Class clsInit
        Public Property pAPP_CompanyName As String = "Evvevo"
        Public Property pAPP_CompileType As String = "Std"
        Public Property IsDealerShipProgram As Boolean = False
        Public Property isMarketingPartner As Boolean = False
        Public DealerInfo As String()

        Public Sub Class_Initialize()
        End Sub

        Public Sub OverRideDealerContactInfo(ByVal DealerNo As String, ByVal DealerName As String, ByVal ContactNumber As String, ByVal SupportEmail As String, ByVal Website As String, ByVal ProdLink As String, ByVal ShortName As String)
            DealerInfo = New String() {DealerNo, DealerName, ContactNumber, SupportEmail, Website, ProdLink, ShortName}
        End Sub
    End Class
End Namespace

Namespace AppPropFNBEvvevo
    Public Class clsInit
        Inherits AppPropRetailEvvevo.clsInit
    End Class
End Namespace
