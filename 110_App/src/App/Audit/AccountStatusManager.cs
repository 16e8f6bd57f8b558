/*
 * Sets the payment type, held in I, on the account chosen through SetSelectedAccountId, then saves
 * the current mode's account table. SetSelectedAccountId must be called before SetAccountStatus.
 * SetAccountStatus finds the non-deleted row with that id, asks AbleToChange whether the change is
 * allowed, and asks for confirmation when an existing type would be replaced. It then clears the
 * requested type from other rows where the rules below apply, updates the chosen row and saves.
 * AbleToChange checks types 2 and 3 only. It refuses when a matching accounting group has data and
 * no other row shares the selected row's current type.
 */
using GARTARO.Domain;
using AmaCore;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace App.Audit
{
    /// <summary>
    /// Смена первичного/вторичного счета для перечисления
    /// </summary>
    class AccountStatusManager
    {
        private IDocumentSession _mainForm;
        /// <summary>
        /// Идентификатор редактируемого расчетного счета
        /// </summary>
        private Guid _editedBankAccountID;

        private Guid GetSelectedAccountId()
        {
            return _editedBankAccountID;
        }

        public void SetSelectedAccountId(Guid value)
        {
            _editedBankAccountID = value;
        }

        public AccountStatusManager(IDocumentSession aa)
        {
            this._mainForm = aa;
        }

        /// <summary>
        /// Смена первичного/вторичного счета для перечисления
        /// </summary>
        /// <param name="paymentType">Тип смены (первичный/вторичный счет для перечисления)</param>
        /// <returns>Выполнено изменение типа счета</returns>
        public bool SetAccountStatus(int paymentType)
        {
            if (!_mainForm.CurrentSettings().a(_mainForm.ActiveForm()))
            {
                return false;
            }

            // The RowState test comes first, and && short-circuits, so no column of a deleted row
            // is ever read; reading one would throw.
            AccountSet.AccountEntry selectedRow = _mainForm.CurrentMode().A.FirstOrDefault(row => (row.RowState != DataRowState.Deleted) && isMasterAccount(row));

            if (selectedRow == null)
            {
                return false;
            }

            // Requesting the type the row already has, when aC() is false, returns false without a
            // prompt or a save.
            if (!selectedRow.aC() && selectedRow.I == paymentType)
            {
                return false;
            }

            // A format string completed in AbleToChange with the name of the payment type that
            // would be left without an account.
            string noMasterAccountMessage = StringTable.chd();

            if (!AbleToChange(noMasterAccountMessage, selectedRow))
            {
                return false;
            }

            // Confirmation is asked only when aC() is false and the stored type differs from the
            // requested one. For example, a row with I = 1 and a request for 2 shows the texts for
            // old type 1 and new type 2. When aC() is true, no prompt is shown.
            if (!selectedRow.aC() && selectedRow.I != paymentType)
            {
                string existingPaymentType = string.Empty;
                string newPaymentType = string.Empty;

                if (selectedRow.aC())
                {
                    existingPaymentType = string.Empty;
                }
                else
                {
                    switch (selectedRow.I)
                    {
                        case 1:
                            existingPaymentType = StringTable.chE();
                            break;
                        case 2:
                            existingPaymentType = StringTable.che();
                            break;
                        default:
                            existingPaymentType = string.Empty;
                            break;
                    }
                }
                // A paymentType other than 1, 2 or 3 leaves newPaymentType empty, and the message
                // is still shown.
                switch (paymentType)
                {
                    case 1:
                        newPaymentType = StringTable.chF();
                        break;
                    case 2:
                        newPaymentType = StringTable.chf();
                        break;
                    case 3:
                        newPaymentType = StringTable.chG();
                        break;
                }

                // Placeholders: {0} is the row's B, {1} its c, {2} the old type text, {3} the new
                // type text, and {4} two line breaks.
                string message = string.Format(StringTable.chg(),
                    selectedRow.B, selectedRow.c, existingPaymentType, newPaymentType,
                    Environment.NewLine + Environment.NewLine);

                if (!MessageDisplay.ConfirmYesNo(_mainForm.ActiveForm(), message))
                {
                    return false;
                }
            }

            // A request for 1 sets every other non-deleted row with aC() false and I = 1 to I = 0
            // and C = false. A request for 2 sets such rows with I = 2 to I = 0 and leaves C
            // alone. A request for 3 leaves other rows untouched.
            foreach (AccountSet.AccountEntry row in _mainForm.CurrentMode().A)
            {
                if ((row.RowState != DataRowState.Deleted) && (row != selectedRow))
                {
                    if ((!row.aC()) && (row.I == 1)
                        && (paymentType == 1))
                    {
                        row.I = 0;
                        row.C = false;
                    }
                    else if ((!row.aC()) && (row.I == 2)
                        && (paymentType == 2))
                    {
                        row.I = 0;
                    }
                }
            }

            // C is true on the chosen row only when its new type is 1.
            if (paymentType == 1)
            {
                selectedRow.C = true;
            }
            else
            {
                selectedRow.C = false;
            }

            selectedRow.I = paymentType;

            // Saves the whole table, including the rows cleared in the loop above.
            EntryRepository.SaveEntries(_mainForm.CurrentMode());

            return true;
        }

        /// <summary>
        /// Проверка доступности смены типа счета
        /// </summary>
        /// <param name="a_noMasterAccountMessage">Сообщение в случае если нет другого счета того же типа</param>
        /// <param name="selectedRow">Строка выбранного расчетного счета</param>
        /// <returns>Доступна смена типа счета для перечисления</returns>
        private bool AbleToChange(string a_noMasterAccountMessage,
            AccountSet.AccountEntry selectedRow)
        {
            // Types 2 and 3 are checked against the Makings and Mortgage groups respectively.
            // Every other type passes without a check.
            if (
                    (selectedRow.I == 2)
                    || (selectedRow.I == 3)
                )
            {

                AccountingGroupsEnum accountingGroups = AccountingGroupsEnum.Makings;
                if (selectedRow.I == 3)
                {
                    accountingGroups = AccountingGroupsEnum.Mortgage;
                }

                // Only the first account returned for the group is used. If there is none, or it
                // has no rows, the change is allowed.
                AccountDataSet.AccountRow vanGroup = AccountRepository.LoadAccountDataByGroup(_mainForm.SessionId(), accountingGroups, null).Accounts.FirstOrDefault();

                if ((vanGroup != null) && (AccountRepository2.HasRows(vanGroup.AccountId)))
                {
                    if (_mainForm.CurrentMode().A.Where(row => (row.RowState != DataRowState.Deleted) && (row.A != selectedRow.A) && (!row.aC()) && (row.I == selectedRow.I)).ToList().Count == 0)
                    {
                        MessageDisplay.ShowInformation(_mainForm.ActiveForm(), string.Format(a_noMasterAccountMessage,
                            selectedRow.I == 2 ?
                                StringTable.chH() :
                                StringTable.BBW()));

                        return false;
                    }
                }
            }

            return true;
        }

        private bool isMasterAccount(AccountSet.AccountEntry row)
        {
            return (row.A == GetSelectedAccountId());
        }
    }
}
