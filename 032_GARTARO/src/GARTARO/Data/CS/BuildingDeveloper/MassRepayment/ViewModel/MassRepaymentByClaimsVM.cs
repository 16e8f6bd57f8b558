/*
 * A view model for repaying a given set of claims. It keeps their ids and shows both the number of
 * claims selected and the number that can be repaid. On RepaymentClaims it writes the repayments
 * for those ids and closes the window.
 */
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using GARTARO.Data.CS.BuildingDeveloper.Model;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;


namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    public class MassRepaymentByClaimsVM : BaseMassRepaymentVM
    {
        private readonly IEnumerable<Guid> _claimIds;
        private readonly string[] declensionClaimArray = { "требование", "требования", "требований" };

        public MassRepaymentByClaimsVM(Form repaymentForm, IEnumerable<Guid> claimIds, int selectedCount, Guid manProcId, IDbConnection conn)
            : base(repaymentForm, manProcId, conn)
        {
            _claimIds = claimIds;
            // The repayable count comes from the ids, while the selected count is taken as given,
            // so the two can differ.
            CanRepaymentClaimsCount = _claimIds.Count();
            SelectedClaimCount = selectedCount;
            // These texts are computed once here; their properties raise no change notifications.
            SelectedClaimText = StringUtils.GetNumEnding(SelectedClaimCount, declensionClaimArray);
            CanRepaymentClaimText = StringUtils.GetNumEnding(CanRepaymentClaimsCount, declensionClaimArray);
        }

        public int SelectedClaimCount { get; private set; }

        public int CanRepaymentClaimsCount { get; private set; }

        public string SelectedClaimText { get; private set; }

        public string CanRepaymentClaimText { get; private set; }

        public override void RepaymentClaims()
        {
            var history = new CreditorClaimHistory()
            {
                DateIn = _registerDate,
                DatePaid = _paymentDate,
                Comment = _requisites,
            };

            // The order matches the by-building model: write the repayments, send statistics, then
            // close.
            _repaymentBO.CreateBuildingRepaymentsByClaimIds(_claimIds, history);
            _repaymentBO.SendDatamartStatisticsRepaymentByClaims();

            base.Commands.CloseWindow.Execute(null);
        }
    }
}
