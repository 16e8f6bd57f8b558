' Implements IExpensesForSecuringCollateralProperty by forwarding OpenCurrentClaimProps unchanged
' to CreditorClaimService.OpenCurrentClaim, which loads the claim by id and opens its edit dialog.
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces

Namespace CreditorClaims
    Public Class CurrentClaimProvider
        Implements IExpensesForSecuringCollateralProperty

        Public Function OpenCurrentClaimProps(claimId As Guid, bankruptcyId As Guid, Optional owner As IWin32Window = Nothing) As GARTARO.Data.CS.CurrentCreditorClaim.Models.CurrentCreditorClaimModel Implements IExpensesForSecuringCollateralProperty.OpenCurrentClaimProps
            Return CreditorClaimService.OpenCurrentClaim(claimId, bankruptcyId, owner)
        End Function
    End Class
End Namespace
