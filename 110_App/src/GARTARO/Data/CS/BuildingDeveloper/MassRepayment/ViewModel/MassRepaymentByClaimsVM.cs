/*
 * Summarises a mass repayment over a given set of claim identifiers: the constructor records their
 * count and a row count and turns each into a plural-form label once, since those setters are
 * private and called only there. Refresh builds the same kind of claim history record as the
 * by-building view model, hands it with all identifiers to the repository and then executes
 * base.Controller's cancel command.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    public class MassRepaymentByClaimsVM : App.Sync.RepaymentViewModelBase
    {
        private readonly IEnumerable<Guid> claimIds;
        public MassRepaymentByClaimsVM(System.Windows.Forms.Form form, IEnumerable<Guid> claimIds, int rowCount, Guid id, System.Data.IDbConnection connection) : base(form, id, connection)
        {
            this.claimIds = claimIds;

            // Count() enumerates claimIds here; the same sequence object is kept and passed to the
            // repository again in Refresh.
            SetClaimCount(this.claimIds.Count());
            SetRowCount(rowCount);
            // Controller() returns rowCount, so SetRowCount must run first; otherwise the label
            // would be chosen for 0.
            SetRowLabel(AmaCore.TextUtils.SelectPluralForm(Controller(), labelForms));
            SetCountLabel(AmaCore.TextUtils.SelectPluralForm(GetClaimCount(), labelForms));
        }

        /// <summary>
        /// Field initializers run before the constructor body, so labelForms is filled when the
        /// constructor uses it even though it is declared below.
        /// </summary>
        private readonly string[] labelForms = new string[] { App.Resources.StringTable.aGZ(), App.Resources.StringTable.Bze(), App.Resources.StringTable.EXz() };

        private int rowCount;
        private int claimCount;

        private string rowLabel;
        private string countLabel;

        public new int Controller()
        {
            return rowCount;
        }

        private void SetRowCount(int count)
        {
            rowCount = count;
        }

        public int GetClaimCount()
        {
            return claimCount;
        }

        private void SetClaimCount(int count)
        {
            claimCount = count;
        }

        public string GetRowLabel()
        {
            return rowLabel;
        }

        private void SetRowLabel(string label)
        {
            rowLabel = label;
        }

        public string GetCountLabel()
        {
            return countLabel;
        }

        private void SetCountLabel(string label)
        {
            countLabel = label;
        }
        public override void Refresh()
        {
            Accounts.ClaimHistoryRecord record = new Accounts.ClaimHistoryRecord()
            {
                DateIn = fromDate,
                DatePaid = toDate,
                Comment = title
            };

            repository.A(claimIds, record);
            repository.B();

            base.Controller.GetCancelCommand().Execute(null);
        }
    }
}
