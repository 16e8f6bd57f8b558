/*
 * Opens the bank-account dialog modally over the active form and returns the identifier of an
 * account saved in it, or null. Both public entry points run a settings check against the active
 * form and then share showBankAccount. That method can preload an existing row from the current
 * mode's account table, subscribes two Saved handlers, shows the dialog, and detaches both
 * handlers in a finally block. One handler records the saved identifier as a string, which is
 * parsed into a Guid after the dialog closes. The other handler runs on every Saved event, finds
 * the matching row and may show an informational message.
 */
using GARTARO.Domain.Debtor.BankAccount;
using AmaCore;
using App.DebtorData2;
using App.Resources;
using App.Shared;
using AppointmentSync;
using CreditorRegistry;
using System;
using System.Linq;
using System.Windows.Forms;

namespace App.Audit
{
    class AccountPicker
    {
        /// <summary>
        /// Session that supplies the settings, the current mode's data, the owner window and the
        /// identifiers used by every method here.
        /// </summary>
        private IDocumentSession _mainForm;
        public AccountPicker(IDocumentSession aa)
        {
            this._mainForm = aa;
        }

        public Guid? PickAccount()
        {
            // If the settings check on the active form fails, no dialog is created and the caller
            // gets null.
            if (!_mainForm.CurrentSettings().A(_mainForm.ActiveForm()))
            {
                return null;
            }

            // Passing null opens the dialog without preloading any account.
            return showBankAccount(null);
        }

        public Guid? PickAccountById(Guid bankAccountid)
        {
            if (!_mainForm.CurrentSettings().a(_mainForm.ActiveForm()))
            {
                return null;
            }

            return showBankAccount(bankAccountid);
        }
        /// <summary>
        /// The dialog receives three values from the current settings, the current mode's data and
        /// the session and tenant ids. SettlementPrompter opens the same dialog with the second
        /// trailing flag set to false; here it is true.
        /// </summary>
        private Guid? showBankAccount(Guid? bankAccountid)
        {
            BankAccountDialog mainForm = new BankAccountDialog(
                _mainForm.CurrentSettings().a(),
                _mainForm.CurrentSettings().B(),
                _mainForm.CurrentSettings().A(),
                _mainForm.CurrentMode(),
                _mainForm.SessionId(),
                _mainForm.TenantId(),
                _mainForm.CurrentSettings().b(),
                false, true, false);

            mainForm.StartPosition = FormStartPosition.CenterParent;

            //Редактируется запись при добавлении нового расчетного счета копированием данных другого расчетного счета
            AccountSet.AccountEntry bankAccountRow;
            // If an id is given but no row in the current mode's table matches it, the dialog
            // opens empty, just as it does for PickAccount.
            if (bankAccountid != null)
            {
                bankAccountRow = null;
                bankAccountRow = _mainForm.CurrentMode().A.FirstOrDefault(a => a.A == bankAccountid.Value);
                if (bankAccountRow != null)
                {
                    mainForm.SetCurrentAccount(BankAccountMapper.CreateDebtorBankAccount(bankAccountRow));
                }
            }

            // Registered before the capturing lambda, and both stay attached for the whole time
            // the dialog is open.
            mainForm.AddSaved(new EventHandler<BankAccountChangedEventArgs>(bankAccount_Saved));

            // The starting value comes from the string table. The lambda overwrites it on each
            // save, and the parse after the dialog decides what is returned.
            string tempId = StringTable.ao();

            //Для нового расчетного счета сохраняется его идентификатор
            EventHandler<BankAccountChangedEventArgs> mainFormGridActionCompleted =
                (sender, args) =>
                {
                    // Only saved events overwrite tempId, so if several saves happen in one dialog
                    // session, the last one decides the result.
                    if (args.IsSaved())
                    {
                        tempId = args.GetAccount().DebtorBankAccountId;
                    }
                };
            mainForm.AddSaved(mainFormGridActionCompleted);
            using (mainForm)
            {
                try
                {
                    mainForm.StartPosition = FormStartPosition.CenterParent;
                    // Blocks until the dialog closes; both Saved handlers run inside this call.
                    mainForm.ShowDialog(_mainForm.ActiveForm());
                }
                finally
                {
                    // A new delegate for the same instance method compares equal to the one added
                    // earlier, because delegate equality uses the target and the method, so this
                    // removes the original subscription.
                    mainForm.RemoveSaved(new EventHandler<BankAccountChangedEventArgs>(bankAccount_Saved));
                    mainForm.RemoveSaved(mainFormGridActionCompleted);
                }
            }


            // For example, a saved id string in Guid format is returned as that Guid. If the
            // initial string-table value survives, or if the string does not parse, the method
            // returns null.
            if (!string.IsNullOrEmpty(tempId))
            {
                Guid bankAccountId = Guid.Empty;
                if (Guid.TryParse(tempId, out bankAccountId))
                {
                    return bankAccountId;
                }
            }
            return null;
        }

        /// <summary>
        /// On a save, dataTransfer runs for the row found, even when that row is null. On any other
        /// event it runs only when the row exists and isControledIntegration returns true.
        /// </summary>
        private void bankAccount_Saved(object sender, BankAccountChangedEventArgs args)
        {
            if (args.IsSaved())
            {
                Guid bankAccountId = default(Guid);
                // If the id does not parse, TryParse leaves Guid.Empty, so the lookup below
                // matches only a row whose A is Guid.Empty.
                Guid.TryParse(args.GetAccount().DebtorBankAccountId, out bankAccountId);

                AccountSet.AccountEntry thisBankAccountRow = _mainForm.CurrentMode().A.FirstOrDefault(a => a.A == bankAccountId);

                dataTransfer(thisBankAccountRow);

                return;
            }

            Guid anketaAccountId = default(Guid);
            Guid.TryParse(args.GetAccount().DebtorBankAccountId, out anketaAccountId);

            AccountSet.AccountEntry anketaAccountRow = _mainForm.CurrentMode().A.FirstOrDefault(a => a.A == anketaAccountId);

            if ((anketaAccountRow != null) && isControledIntegration(args.GetAccount(), anketaAccountRow))
            {
                dataTransfer(anketaAccountRow);
            }
        }

        /// <summary>
        /// Проверка, может ли расчетный счет быть обработан с учетом его статуса
        /// </summary>
        /// <param name="e">Расчетный счет</param>
        /// <param name="bankAccountRow">Строка отображаемого в таблице расчетного счета</param>
        /// <returns>Расчетный счет может быть обработан</returns>
        private bool isControledIntegration(DebtorBankAccount e,
           AccountSet.AccountEntry bankAccountRow)
        {
            // Three combinations are rejected: the first status with F and L both false, the
            // second with F false and L true, and the third with F true and L false. Any other
            // pairing, including a status that matches none of the three strings, returns true.
            if ((e.BankAccountStatus == StringTable.CwT()) && (!bankAccountRow.F)
                && (!bankAccountRow.L))
            {
                return false;
            }

            if ((e.BankAccountStatus == StringTable.bmo()) && (!bankAccountRow.F)
                && (bankAccountRow.L))
            {
                return false;
            }

            if ((e.BankAccountStatus == StringTable.bmO()) && (bankAccountRow.F)
                && (!bankAccountRow.L))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Обработка расчетного счета
        /// </summary>
        /// <param name="thisBankAccountRow">Обрабатываемый расчетный счет</param>
        private void dataTransfer(AccountSet.AccountEntry thisBankAccountRow)
        {
            // A null row does nothing. Otherwise the record is loaded by the row's B and the
            // tenant id, and the message is shown only when its DebtorBankCardTable has at least
            // one row.
            if ((thisBankAccountRow != null) && (RecordStore.LoadByNameAndId(thisBankAccountRow.B, _mainForm.TenantId()).DebtorBankCardTable.Any()))
            {
                MessageDisplay.ShowInformation(_mainForm.ActiveForm(), StringTable.chn());
            }
        }
    }
}
