using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using GARTARO.Data.CS.BuildingDeveloper.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    /// <summary>
    /// Mass repayment of the claims chosen in the register (one record per claim, or per group of
    /// co-creditors): the register date, the payment date and the requisites go into each record,
    /// then the window closes. Written from its callers and 110's decompiled copy.
    /// </summary>
    public class MassRepaymentByClaimsVM : BaseMassRepaymentVM
    {
        private readonly List<Guid> _claimIds;

        public MassRepaymentByClaimsVM(Form repaymentForm, IEnumerable<Guid> claimIds, int rowCount, Guid manProcId, IDbConnection conn)
            : base(repaymentForm, manProcId, conn)
        {
            _claimIds = claimIds.ToList();
            RowCount = rowCount;
        }

        /// <summary>The rows chosen in the register (a group of co-creditors counts once).</summary>
        public int RowCount { get; private set; }

        public int ClaimCount => _claimIds.Count;

        public override void RepaymentClaims()
        {
            _repaymentBO.CreateBuildingRepaymentsByClaimIds(_claimIds, new CreditorClaimHistory { DateIn = RegisterDate, DatePaid = PaymentDate, Comment = Requisites });
            _repaymentBO.SendDatamartStatisticsRepaymentByClaims();
            Commands.CloseWindow.Execute(null);
        }
    }
}
