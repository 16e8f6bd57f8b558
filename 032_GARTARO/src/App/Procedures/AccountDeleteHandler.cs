using DataAccess;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.Procedures
{
    /// <summary>
    /// Deletes the chosen debtor accounts from the accounts tab, beside AccountBlockHandler: for a user with
    /// edit rights and after the user confirms.
    /// </summary>
    internal class AccountDeleteHandler
    {
        private readonly IDebtorAccountsTabContext viewState;

        public AccountDeleteHandler(IDebtorAccountsTabContext viewState)
        {
            this.viewState = viewState;
        }

        /// <returns>Whether accounts were deleted.</returns>
        public bool Execute(IEnumerable<Guid> accountIds)
        {
            if (!viewState.TabBridge.CheckEditUserAccess(viewState.ParentForm))
            {
                return false;
            }
            IList<DeptorAccountDS.DeptorAccountRow> rows = viewState.DebtorAccountDS.DeptorAccount
                .Where(row => row.RowState != System.Data.DataRowState.Deleted && accountIds.Contains(row.deptor_account_id)).ToList();
            if (!rows.Any() || !Alert.YesNo(viewState.ParentForm, $"Удалить выбранные счета ({rows.Count})?"))
            {
                return false;
            }
            foreach (DeptorAccountDS.DeptorAccountRow row in rows)
            {
                row.Delete();
            }
            DeptorAccountBO.UpdateAll(viewState.DebtorAccountDS);
            return true;
        }
    }
}
