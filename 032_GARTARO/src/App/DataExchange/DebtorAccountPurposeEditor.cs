/*
 * Changes the purpose (account_type) of the debtor account row picked through
 * SelectedDebtorAccountId, then saves the whole debtor account data set. SetAccountPurpose runs
 * these steps in order: user access check, row lookup, a no-change check, a guard against
 * transactions recorded for the old purpose's accounting group, a confirmation when an existing
 * purpose is replaced, and finally clearing that purpose from other rows. SelectedDebtorAccountId
 * must be set before SetAccountPurpose is called. Both members work on the data set and form held
 * by the IDebtorAccountsTabContext given to the constructor.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;
using GARTARO.Domain;
using System.Data;
using DataAccess;

namespace App.DataExchange
{
    internal class DebtorAccountPurposeEditor
    {
        /// <summary>
        /// Supplies the debtor account data set, the parent form for dialogs, the manager procedure
        /// id and the access check, so every read and write here goes through it.
        /// </summary>
        private IDebtorAccountsTabContext ViewState { get; set; }
        private Guid _selectedDebtorAccountId;

        public DebtorAccountPurposeEditor(IDebtorAccountsTabContext viewState)
        {
            ViewState = viewState;
        }

        /// <summary>
        /// Returns true only when the new purpose was applied and UpdateAll ran. Every refusal,
        /// missing row, unchanged purpose or declined confirmation returns false without touching
        /// any row.
        /// </summary>
        public bool SetAccountPurpose(Int32 accountType)
        {
            if (!ViewState.TabBridge.CheckEditUserAccess(ViewState.ParentForm))
                return false;

            // Rows marked Deleted are skipped, because reading their columns would throw. If the
            // id was never set it is Guid.Empty.
            DeptorAccountDS.DeptorAccountRow deptorAccountRow = ViewState.DebtorAccountDS.DeptorAccount.FirstOrDefault(accountRow => accountRow.RowState != DataRowState.Deleted && accountRow.deptor_account_id == SelectedDebtorAccountId);
            if (deptorAccountRow == null)
                return false;

            // Picking the purpose the row already has is treated as no change and returns false.
            if (!deptorAccountRow.Isaccount_typeNull() && deptorAccountRow.account_type == accountType)
                return false;

            var message = "Нельзя изменить назначение счета, так как в учетной группе {0} зарегистрированы денежные операции.";
            // Runs before the confirmation dialog, so a blocked change never asks the user
            // anything.
            if (!CheckAccountTransactionsForAccountGroupFlag(message, deptorAccountRow))
                return false;

            // The dialog appears only when the row already has a different purpose; a row whose
            // account_type is null gets its purpose with no question.
            if (!deptorAccountRow.Isaccount_typeNull() && deptorAccountRow.account_type != accountType)
            {
                string currentPurpose = string.Empty;
                string newPurpose = string.Empty;

                if (deptorAccountRow.Isaccount_typeNull())
                    currentPurpose = string.Empty;
                else
                    switch (deptorAccountRow.account_type)
                    {
                        case 1: currentPurpose = " назначен счётом основным"; break;
                        case 2: currentPurpose = " назначен счётом для задатков"; break;
                        default: currentPurpose = string.Empty; break;
                    }

                switch (accountType)
                {
                    case 1: newPurpose = "основным"; break;
                    case 2: newPurpose = "счётом для задатков"; break;
                    case 3: newPurpose = "счётом для залогов"; break;
                }

                // The {4} placeholder is used twice to put a blank line into the dialog. The
                // new-purpose text stays empty for any accountType other than 1, 2 or 3.
                string question = string.Format("Счёт {0} в {1} {2}. {4} Вы уверены, что хотите назначить этот счёт {3}? {4} После изменения назначения будет произведён пересчет остатков", deptorAccountRow.account, deptorAccountRow.bank_fullname, currentPurpose, newPurpose, Environment.NewLine + Environment.NewLine);
                
                if (!Alert.YesNo(ViewState.ParentForm, question))
                    return false;
            }

            // Types 1 and 2 may belong to only one row at a time. Type 3, like any other value,
            // may be shared by several rows.
            foreach (DeptorAccountDS.DeptorAccountRow deptorAccRow in ViewState.DebtorAccountDS.DeptorAccount)
            {
                if (deptorAccRow.RowState != DataRowState.Deleted && deptorAccRow != deptorAccountRow)
                {
                    // For example, if row A has type 1 and is active and row B is set to 1, A
                    // drops to type 0 and becomes inactive, and B becomes type 1 and active.
                    if (!deptorAccRow.Isaccount_typeNull() && deptorAccRow.account_type == 1 && accountType == 1)
                    {
                        deptorAccRow.account_type = 0;
                        deptorAccRow.is_active = false;
                    }
                    else if (!deptorAccRow.Isaccount_typeNull() && deptorAccRow.account_type == 2 && accountType == 2)
                        deptorAccRow.account_type = 0;
                }
            }

            // is_active follows the purpose: only the type-1 row is active.
            if (accountType == 1)
                deptorAccountRow.is_active = true;
            else
                deptorAccountRow.is_active = false;

            deptorAccountRow.account_type = accountType;
            // Saves the whole data set, so the changes to other rows and the selected row are
            // written together.
            DeptorAccountBO.UpdateAll(ViewState.DebtorAccountDS);

            return true;
        }

        /// <summary>
        /// Write-only from outside: callers set the selection, and only this class reads it.
        /// </summary>
        public Guid SelectedDebtorAccountId 
        { 
            private get 
            { 
                return _selectedDebtorAccountId;  
            }
            set
            {
                _selectedDebtorAccountId = value;
            }
        }
        /// <summary>
        /// Проверить наличия денежных операций 
        /// </summary>
        /// <param name="message">Текст</param>
        /// <param name="deptorAccountRow">Строка</param>
        /// <returns>false, если назначение счета изменить нельзя</returns>
        private bool CheckAccountTransactionsForAccountGroupFlag(string message, DeptorAccountDS.DeptorAccountRow deptorAccountRow)
        {
            // Applies only when the row's current purpose is 2 or 3. Type 2 maps to the Makings
            // accounting group and type 3 to Mortgage.
            if (!deptorAccountRow.Isaccount_typeNull() && (deptorAccountRow.account_type == 2 || deptorAccountRow.account_type == 3))
            {
                AccountingGroupsEnum deptorId = AccountingGroupsEnum.Makings;
                if (deptorAccountRow.account_type == 3)
                    deptorId = AccountingGroupsEnum.Mortgage;

                // Only the first account returned for the procedure and group is checked.
                AccountDS.AccountRow accountRow = AccountBO.GetByGroupAndManprocId(ViewState.ManprocId, deptorId).Account.FirstOrDefault();
                // The change is refused only when that group's account reports transactions and no
                // other live row holds the same purpose. If a second type-2 row exists, moving one
                // of them away is allowed.
                if (accountRow != null && AccountTransactionBO.CheckAccountTransactionsByAccountId(accountRow.account_id) && ViewState.DebtorAccountDS.DeptorAccount.Where(otherRow => otherRow.RowState != DataRowState.Deleted && !otherRow.Isaccount_typeNull() && otherRow.deptor_account_id != deptorAccountRow.deptor_account_id && otherRow.account_type == deptorAccountRow.account_type).ToList().Count == 0)
                {
                    Alert.Info(ViewState.ParentForm, string.Format(message, deptorAccountRow.account_type == 2 ? "для Задатков" : "Залоговый"));
                    return false;
                }
            }
            return true;
        }
    }
}
