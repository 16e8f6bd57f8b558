/*
 * Sends the selected settlement accounts to control, or removes a reaction from them, depending on
 * how many are selected and who the user is. SettleSelected keeps only the current mode's rows
 * whose ids are in the given set and whose F and L are both false. If none remain, it shows a
 * warning. If several remain, the two matching user ids get a three-way notice dialog and everyone
 * else gets a yes/no confirmation. A single row opens the bank-account dialog instead. The
 * multi-row paths set L on every row, save the table, and then call ControlPersonCache with a
 * document code chosen by the path.
 */
using Accounts;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.DebtorData2;
using App.Resources;
using App.Shared;
using CreditorRegistry;
using DataAccess;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;


namespace App.Audit
{
    /// <summary>
    /// Отправка расчетных счетов на контроль/снятие с контроля
    /// </summary>
    class SettlementPrompter
    {
        private IDocumentSession _mainForm;
        public SettlementPrompter(IDocumentSession aa)
        {
            this._mainForm = aa;
        }

        /// <summary>
        /// Ids that match no row, or that repeat, simply select nothing extra; the filter walks the
        /// table once and tests each row against ids.
        /// </summary>
        public bool SettleSelected(IEnumerable<Guid> ids)
        {
            if (!_mainForm.CurrentSettings().a(_mainForm.ActiveForm()))
            {
                return false;
            }

            // Rows with F or L already set are excluded, so rows already marked by these paths are
            // never selected again.
            IList<AccountSet.AccountEntry> loadedBankAccounts = _mainForm.CurrentMode().A
                .Where(a => (!a.F) && (!a.L) && ids.Contains(a.A)).ToList();

            if (!loadedBankAccounts.Any())
            {
                MessageDisplay.ShowWarning(_mainForm.ActiveForm(), StringTable.chh());

                return false;
            }

            if (loadedBankAccounts.Count > 1)
            {
                // Only users whose id equals one of the two enum Guids get the three-way dialog.
                // Every other user gets the reaction-removal confirmation.
                if ((_mainForm.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.CancelHandling))
                    || (_mainForm.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.CancelExport)))
                {
                    return sendToControlSeveralAccounts(loadedBankAccounts);
                }
                else
                {
                    return takeAwayReactionFromSeveralAccounts(loadedBankAccounts);
                }
            }

            //выбрана запись расчетного счета на отправку на контроль
            return sendToControlSingleAccount(loadedBankAccounts.First());
        }

        /// <summary>
        /// Отправка на контроль нескольких расчетных счетов
        /// </summary>
        /// <param name="a_loadedBankAccounts"></param>
        private bool sendToControlSeveralAccounts(IList<AccountSet.AccountEntry> a_loadedBankAccounts)
        {

            // The dialog text reports the count. The caption is the product name, and the three
            // strings are the button texts.
            string programName = System.Windows.Forms.Application.ProductName;
            string accountsText = getSeveralAccounts(a_loadedBankAccounts.Count);
            string sendAll = StringTable.chI();
            string sendOnlyApp = StringTable.chi();
            string noSending = StringTable.CachedString792();

            NoticeForm form = new NoticeForm(accountsText,
                        programName, sendAll, sendOnlyApp, noSending, ShellHelper.GetStockIcon(MessageBoxIcon.Asterisk), 450, false);

            // The height is set after construction and overrides what the form chose for itself.
            form.Height = 140;

            using (form)
            {
                form.ShowDialog(_mainForm.ActiveForm());

                form.Result();

                // PdfCompressed stamps each row's l with the current local time and uses the
                // WithAPP code. Word calls aj() on each row instead and uses the WithoutAPP code.
                // Any other result returns false with no rows changed.
                switch (form.Result())
                {
                    case ReportFormat.PdfCompressed:
                        {
                            foreach (AccountSet.AccountEntry bankAccount in a_loadedBankAccounts)
                            {
                                bankAccount.L = true;
                                bankAccount.l = DateTime.Now;
                            }

                            // The rows are saved before ProcessById is called, so processing
                            // starts only after the changes are in the table store.
                            EntryRepository.SaveEntries(_mainForm.CurrentMode());

                            ControlPersonCache.A().ProcessById(_mainForm.Connection(), _mainForm.SessionId(), DocumentCode.SendBankAccountToControlWithAPP, null);

                            return true;
                        }
                    case ReportFormat.Word:
                        {
                            foreach (AccountSet.AccountEntry bankAccount in a_loadedBankAccounts)
                            {
                                bankAccount.L = true;
                                bankAccount.aj();
                            }

                            EntryRepository.SaveEntries(_mainForm.CurrentMode());

                            // Same steps as the PdfCompressed branch, except that this branch
                            // calls aj() instead of stamping l, and passes a different document
                            // code.
                            ControlPersonCache.A().ProcessById(_mainForm.Connection(), _mainForm.SessionId(), DocumentCode.SendBankAccountToControlWithoutAPP, null);

                            return true;
                        }
                    default:
                        {
                            return false;
                        }
                }
            }

        }

        /// <summary>
        /// Отправка на контроль одного расчетного счета
        /// </summary>
        /// <param name="a_bankAccount"></param>
        private bool sendToControlSingleAccount(AccountSet.AccountEntry a_bankAccount)
        {
            // Collects the same settings values that AccountPicker passes to this dialog.
            App.Shared.b mainForm = _mainForm.CurrentSettings();
            IBankLookup mainFormCommonManager = _mainForm.CurrentSettings().A();

            string headerId = mainForm.a();
            DateTime date = mainForm.B();
            Guid valueVersionId = mainForm.b();

            BankAccountDialog bankAccountSendForm = new BankAccountDialog(
                                                                headerId,
                                                                date,
                                                                mainFormCommonManager,
                                                                _mainForm.CurrentMode(),
                                                                _mainForm.SessionId(),
                                                                _mainForm.TenantId(),
                                                                valueVersionId, 
                                                                false, false, false);

            // The dialog is marked as modified and preloaded with the row before it is shown. The
            // method returns true only if the dialog closes with OK.
            bankAccountSendForm.SetIsModified(true);
            bankAccountSendForm.SetCurrentAccount(BankAccountMapper.CreateDebtorBankAccount(a_bankAccount));

            bool result = false;
            using (bankAccountSendForm)
            {
                result = (bankAccountSendForm.ShowDialog(_mainForm.ActiveForm()) == DialogResult.OK);
            }

            return result;
        }

        /// <summary>
        /// Сообщение при отправке нескольких расчетных счетов
        /// </summary>
        /// <param name="a_countOfAccounts">Общее количество отправляемых расчетных счетов</param>
        /// <returns>Сообщение</returns>
        private string getSeveralAccounts(int a_countOfAccounts)
        {
            // Each SelectPluralForm call gets the count and three forms. Here the second and third
            // forms are the same string, so only two wordings can result.
            string accountsText = TextUtils.SelectPluralForm(a_countOfAccounts,
                StringTable.chJ(), StringTable.chj(),
                StringTable.chj());

            string paymentDocumentsText = TextUtils.SelectPluralForm(a_countOfAccounts,
                StringTable.bHk(), StringTable.chK(),
                StringTable.chk());

            string thirdText = TextUtils.SelectPluralForm(a_countOfAccounts,
                StringTable.chL(), StringTable.chl(),
                StringTable.chl());

            // Placeholders: {0} is the count, and {1} to {3} are the three chosen forms.
            return string.Format(StringTable.chM(),
                a_countOfAccounts, accountsText, paymentDocumentsText, thirdText);
        }

        /// <summary>
        /// Снятие реакции с нескольких расчетных счетов
        /// </summary>
        private bool takeAwayReactionFromSeveralAccounts(IList<AccountSet.AccountEntry> loadedBankAccounts)
        {
            // Answering no returns false, and nothing is marked or saved.
            string message = getReactionMessage(loadedBankAccounts.Count);

            if (!MessageDisplay.ConfirmYesNo(_mainForm.ActiveForm(), message))
            {
                return false;
            }

            foreach (AccountSet.AccountEntry bankAccount in loadedBankAccounts)
            {
                // Applies the same row updates as the Word branch of the three-way dialog, but is
                // followed by the CancelBankAccountReaction code.
                bankAccount.L = true;
                bankAccount.aj();
            }

            EntryRepository.SaveEntries(_mainForm.CurrentMode());

            ControlPersonCache.A().ProcessById(_mainForm.Connection(), _mainForm.SessionId(), DocumentCode.CancelBankAccountReaction, null);

            return true;
        }

        /// <summary>
        /// Сообщение о снятии реакции с расчетных счетов
        /// </summary>
        /// <param name="a_accountsCount">Количество расчетных счетов</param>
        /// <returns>Сообщение</returns>
        private string getReactionMessage(int a_accountsCount)
        {
            // The forms for {1} are the same strings used for the second form in
            // getSeveralAccounts. The {2} forms repeat their last entry, so only two wordings are
            // possible.
            string accounts = TextUtils.SelectPluralForm(a_accountsCount,
                StringTable.bHk(),
                StringTable.chK(),
                StringTable.chk());

            string accountsFrom = TextUtils.SelectPluralForm(a_accountsCount,
                StringTable.chJ(),
                StringTable.chm(),
                StringTable.chm());

            return string.Format(StringTable.chN(),
                       a_accountsCount, accounts, accountsFrom);
        }

    }
}
