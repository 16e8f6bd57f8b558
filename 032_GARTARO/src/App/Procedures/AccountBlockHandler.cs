/*
 * Marks a debtor's bank accounts as blocked, starting from a set of selected account ids.
 * BlockAccounts checks edit rights and keeps only the selected accounts that are neither closed
 * nor already blocked. It then picks one of three paths. A single account opens the account edit
 * form. Several accounts get a confirmation dialog, which for two procedure types also offers a
 * choice of block date. The mass paths change the rows in the shared dataset, save it and send a
 * statistics event named after the path taken.
 */
using GARTARO.Data.CS.CustomMessageBox;
using GARTARO.Data.CS.Debtor.Forms;
using GARTARO.Data.CS.Debtor.Model;
using DataAccess;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace App.Procedures
{
    /// <summary>
    /// Хелпер для работы с функциями блокировки счетов в карточке должника
    /// </summary>
    internal class AccountBlockHandler
    {
        /// <summary>
        /// Supplies everything the handler reads or changes: the parent form, the tab bridge, the
        /// accounts dataset, and the procedure, debtor and connection values.
        /// </summary>
        private readonly IDebtorAccountsTabContext viewState;

        public AccountBlockHandler(IDebtorAccountsTabContext viewState)
        {
            this.viewState = viewState;
        }

        /// <summary>
        /// Отметка о блокировке счетов (массовая)
        /// </summary>
        /// <param name="accountIds">Ид-ов элементов для обработки</param>
        /// <returns>Были ли произведены изменения</returns>
        public bool BlockAccounts(IEnumerable<Guid> accountIds)
        {
            // Without edit access nothing is changed and the caller gets false.
            if (!viewState.TabBridge.CheckEditUserAccess(viewState.ParentForm))
            {
                return false;
            }

            // Filters the dataset rows rather than the id list. Ids with no matching row are
            // ignored, and repeated ids cannot produce a row twice.
            IList<DeptorAccountDS.DeptorAccountRow> debtorAccountsToMark = viewState.DebtorAccountDS.DeptorAccount
                .Where(debtorAccountRow => !debtorAccountRow.is_close && !debtorAccountRow.is_blocked
                    && accountIds.Contains(debtorAccountRow.deptor_account_id)).ToList();
            // This branch is also taken when accountIds is empty or none of its ids match an open,
            // unblocked row.
            if (!debtorAccountsToMark.Any())
            {
                Alert.Warning(viewState.ParentForm, "Массовой блокировке не подлежат закрытые и заблокированные счета.\r\n" +
                    "Перед блокировкой убедитесь, что они исключены из списка.");
                return false;
            }
            else if (debtorAccountsToMark.Count > 1)
            {
                // Only debt-restructuring and new-observation procedures get the dialog that asks
                // whether to store the current date or an empty date.
                if (viewState.ProcedureType == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                    || viewState.ProcedureType == DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew))
                {
                    return ShowCustomMessageBoxAndMarkBlocked(debtorAccountsToMark);
                }
                else
                {
                    return ShowSimpleMessageBoxAndMarkBlocked(debtorAccountsToMark);
                }
            }

            // Exactly one eligible row reaches here. It is not marked directly; the result depends
            // on the user confirming the edit form.
            return ProcessDebtorAccount(debtorAccountsToMark.First());
        }

        /// <summary>
        /// Показ кастомного окна
        /// </summary>
        private bool ShowCustomMessageBoxAndMarkBlocked(IList<DeptorAccountDS.DeptorAccountRow> debtorAccountsToMark)
        {
            // The dialog title is the application's product name.
            string title = System.Windows.Forms.Application.ProductName;
            string text = GetCountText(debtorAccountsToMark.Count);
            string button1Text = "Сохранить с текущей датой";
            string button2Text = "Сохранить с пустой датой";
            string button3Text = "Отмена";

            var msgCustom = new FormMessageCustomButtons(text, title, button1Text, button2Text, button3Text,
                        WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Asterisk), 450, false);
            // The height is set after construction, overriding the size the form would otherwise
            // have.
            msgCustom.Height = 140;
            using (msgCustom)
            {
                msgCustom.ShowDialog(viewState.ParentForm);
                var result = msgCustom.CustomButtonResult;
            }

            // Button1 stamps the block date, Button2 clears it, and Button3 or any other close
            // returns false with the rows untouched.
            if (msgCustom.CustomButtonResult == CustomButtonResult.Button1)
            {
                foreach (var debtorAccountRow in debtorAccountsToMark)
                {
                    debtorAccountRow.is_blocked = true;
                    debtorAccountRow.blocked_date = DateTime.Now;
                }
                // Saves the whole dataset passed in the context, not only the rows marked in the
                // loop above.
                DeptorAccountBO.UpdateAll(viewState.DebtorAccountDS);
                // The statistics section records which date option was chosen, so each branch
                // sends a different one.
                Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(
                    viewState.Conn, viewState.ManprocId, Interop.Datamart.DMStatisticSections.NewDebtorCard_MassDebtorAccount_MarkBlockedCurrentDate);
                return true;
            }
            else if (msgCustom.CustomButtonResult == CustomButtonResult.Button2)
            {
                foreach (var debtorAccountRow in debtorAccountsToMark)
                {
                    debtorAccountRow.is_blocked = true;
                    // Blocked with a null date, matching the Button2 "empty date" choice.
                    debtorAccountRow.Setblocked_dateNull();
                }
                DeptorAccountBO.UpdateAll(viewState.DebtorAccountDS);
                Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(
                    viewState.Conn, viewState.ManprocId, Interop.Datamart.DMStatisticSections.NewDebtorCard_MassDebtorAccount_MarkBlockedNullDate);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Показ стандартного окна с 2-мя кнопками
        /// </summary>
        private bool ShowSimpleMessageBoxAndMarkBlocked(IList<DeptorAccountDS.DeptorAccountRow> debtorAccountsToMark)
        {
            // Without the procedure-type date choice, confirmed accounts are always blocked with
            // an empty date.
            if (Alert.YesNo(viewState.ParentForm, GetConfirmationText(debtorAccountsToMark.Count)))
            {
                foreach (var debtorAccountRow in debtorAccountsToMark)
                {
                    debtorAccountRow.is_blocked = true;
                    debtorAccountRow.Setblocked_dateNull();
                }
                DeptorAccountBO.UpdateAll(viewState.DebtorAccountDS);
                Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(
                    viewState.Conn, viewState.ManprocId, Interop.Datamart.DMStatisticSections.NewDebtorCard_MassDebtorAccount_MarkBlocked);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Обработка одного счета
        /// </summary>
        private bool ProcessDebtorAccount(DeptorAccountDS.DeptorAccountRow debtorAccountToMark)
        {
            IDebtorAccountsTabBridge tabBridge = viewState.TabBridge;
            IDebtorAccountBridge debtorBankAccountBridge = viewState.TabBridge.GetDebtorAccountBridge();
            string licenseToken = tabBridge.GetLicenseToken();
            DateTime maxSupportDate = tabBridge.GetMaxSupportDate();
            var manprocId = viewState.ManprocId;
            var debtorId = viewState.DebtorId;
            var amaUserId = tabBridge.GetCurrentAmaUserId();
            // The three trailing false arguments are passed unchanged to FormDebtorAccount.
            using (var frmEdit = new FormDebtorAccount(licenseToken,
                maxSupportDate,
                debtorBankAccountBridge,
                viewState.DebtorAccountDS,
                manprocId,
                debtorId,
                amaUserId,
                false,
                false,
                false
                ))
            {
                // Tells the edit form it was opened to block an account, then preloads it with the
                // bank account built from the selected row.
                frmEdit.StartFromBlockDebtorAccount = true;
                frmEdit.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(debtorAccountToMark);

                // Only an OK dialog result counts as a change; cancelling or closing gives false.
                return frmEdit.ShowDialog(viewState.ParentForm) == DialogResult.OK;
            }
        }

        /// <summary>
        /// Получение текста с количеством
        /// </summary>
        private string GetCountText(int count)
        {
            // Each call gets the three forms of one word that agree with the count, so the
            // sentence stays grammatical for any number of accounts.
            string ending1 = StringUtils.GetWordEnding(count, "ый", "ых", "ых");
            string ending2 = StringUtils.GetWordEnding(count, "счёт", "счёта", "счетов");
            string ending3 = StringUtils.GetWordEnding(count, "ет", "ут", "ут");
            // The array fills the four placeholders in order: count, adjective ending, noun, then
            // verb ending.
            return string.Format("{0} блокируем{1} {2} буд{3} иметь одинаковую дату блокировки.",
                new object[] { count, ending1, ending2, ending3 });
        }

        /// <summary>
        /// Получение текста подтверждения пользователя на блокировку нескольких счетов
        /// </summary>
        private string GetConfirmationText(int count)
        {
            string ending1 = StringUtils.GetWordEnding(count, "счёт", "счёта", "счетов");
            string ending2 = StringUtils.GetWordEnding(count, "ый", "ые", "ые");
            // Same pattern with two endings: the noun form after the count, and the ending of the
            // adjective meaning "blocked".
            return string.Format("Вы уверены, что хотите отметить {0} {1} как заблокированн{2}?", count, ending1, ending2);
        }
    }
}
