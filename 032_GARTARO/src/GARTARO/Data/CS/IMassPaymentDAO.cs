/*
 * Data access for mass payment of a procedure's claims: total unpaid sum, claims, amounts already
 * paid within a transaction, writing payments from a MassRepaymentInfo, and a builder check.
 */
using GARTARO.Data.CS.MassPayment.Model;
using System;
using OBVEVO.Domain.MassPayment;
using MassRepaymentInfo = OBVEVO.Domain.MassPayment.MassRepaymentInfo;
using OBVEVO.Domain.CreditorClaim;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.Data.CS
{
    public interface IMassPaymentDAO
    {
        decimal GetTotalUnpaidClaimSum(Guid manprocId);
        IEnumerable<MassPaymentClaimInfo> GetClaims(Guid manProcId);
        IEnumerable<ClaimPaidInfo> GetClaimPaidAmounts(Guid manprocID, IDbTransaction tr);
        void AddClaimPayments(MassRepaymentInfo massRepaymentInfo, Guid manprocId);
        bool IsBuilder(Guid manprocId, IDbTransaction tr = null);
    }
}
