/*
 * Gathers the input for one mass repayment: the creating outcome type, the chosen account and
 * account group, the repayment date and the claims it covers.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassPayment
{
    public class MassRepaymentInfo
    {
        public MassPaymentCreatingOutcomeType CreatingOutcomeType { get; set; }

        public MassPaymentAccountInfo SelectedAccount { get; set; }

        public MassPaymentAccountGroupInfo SelectedAccountGroup { get; set; }

        public DateTime RepaymentDate { get; set; }

        public List<MassPaymentClaimInfo> Claims { get; set; }
    }
}
