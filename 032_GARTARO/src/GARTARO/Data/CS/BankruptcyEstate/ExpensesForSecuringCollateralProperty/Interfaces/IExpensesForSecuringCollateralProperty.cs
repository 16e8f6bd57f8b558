/*
 * Declares one call that opens a current claim's properties for a claim in a procedure and returns
 * its model.
 */
using GARTARO.Data.CS.CurrentCreditorClaim.Models;
using System;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces
{
    public interface IExpensesForSecuringCollateralProperty
    {
        CurrentCreditorClaimModel OpenCurrentClaimProps(Guid claimId, Guid manProcId, IWin32Window owner = null);
    }
}
