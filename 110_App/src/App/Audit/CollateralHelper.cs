namespace App.Audit
{
    using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using App.Calendar2;
    using App.DebtDialogs;
    using App.Resources;
    using App.Shared;
    using CreditorRegistry;
    using DataAccess;

    /// <summary>
    /// Вспомогательные методы оплаты обеспечения
    /// </summary>
    public class CollateralHelper
    {
        /// <summary>
        /// Обработать форму расходов оплаты обеспечения
        /// </summary>
        /// <param name="payGetInfo">информация о результатах модального окна</param>
        /// <param name="caseId">Id Дело кейса</param>
        /// <param name="emittentRepayShare">эмитент погашения доли</param>
        /// <param name="issuerAccount">Счет эмитента</param>
        /// <param name="currentUser">текущий пользователь</param>
        /// <param name="winnersRegistry">Id реестра победителей</param>
        /// <param name="quickDebit">Id Быстрое расходование</param>
        /// <param name="formOwner">Владелец формы</param>
        /// <returns>информация о результатах модального окна</returns>
        public static ForClaimPaidInfoModel ShowCollateralDialog(ForClaimPaidInfoModel payGetInfo, Guid caseId, string emittentRepayShare, DateTime issuerAccount, IBankLookup currentUser, Guid winnersRegistry, Guid quickDebit, IWin32Window formOwner = null)
        {
            // The arguments land in the PaidClaimsForm constructor by position. caseId becomes the
            // debtor, and the winners registry and quick-debit ids become systemDocs and
            // creditorRegister.
            using (var paySucuringForm = new PaidClaimsForm(payGetInfo, caseId, emittentRepayShare, issuerAccount, currentUser, winnersRegistry, quickDebit))
            {
                if (paySucuringForm.ShowDialog(formOwner) == DialogResult.OK)
                {
                    // The save is queued only after an OK close, before the result is returned.
                    ControlPersonCache.A().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.cQ);
                    return paySucuringForm.HookContextMenu();
                }

                // Null tells the caller that the dialog was cancelled. OnCalculateDoWork checks
                // for this.
                return null;
            }
        }

        /// <summary>
        /// Получает описание оплаты обеспечения
        /// </summary>
        /// <param name="caseId">Id Дело кейса</param>
        /// <param name="amount">Сумма к оплате</param>
        /// <param name="dtReportStart">Минимальная дата оплаты</param>
        /// <returns>информация о результатах модального окна</returns>
        public static ForClaimPaidInfoModel CreateOutcome(Guid caseId, decimal amount, DateTime dtReportStart)
        {
            return new ForClaimPaidInfoModel
            {
                SumToPaid = amount,
                MinDatePaid = dtReportStart,
                DatePaid = DateTime.Now,
                IsComfirmed = StringTable.cfc(),
                IsCreateRecordOutcome = false,
                ListAccount = LoadAccounts(caseId),
                SelectedAccountId = string.Empty
            };
        }

        /// <summary>
        /// Получает список счетов дела
        /// </summary>
        /// <param name="caseId">Id Дело кейса</param>
        /// <returns>список счетов</returns>
        private static List<AccountInfoModel> LoadAccounts(Guid caseId)
        {
            var paymentDetails = new List<AccountInfoModel>();
            foreach (AccountSet.AccountEntry accountEntry in EntryRepository.LoadByFilter(caseId).A)
            {
                // Only entries whose type code is 3 or 1 are listed. Code 3 is also what marks the
                // item as a mortgage in CreateAccountItem.
                if (accountEntry.I != 3L && accountEntry.I != 1L)
                {
                    continue;
                }
                
                // Indexing [0] assumes every listed account has a contact row, and throws
                // otherwise.
                var contact = AddressRepository.LoadByKey(accountEntry.b, null, null).A[0];
                string accountInfo = string.Empty;
                if (!contact.Bv())
                {
                    accountInfo = contact.x;
                }
                else if (!contact.ad())
                {
                    accountInfo = contact.b;
                }

                AccountInfoModel paymentWrite = CreateAccountItem(accountEntry, accountInfo);
                paymentDetails.Add(paymentWrite);
            }

            return paymentDetails;
        }

        /// <summary>
        /// Получает описание счета
        /// </summary>
        /// <param name="tradeClaim">Запись счета</param>
        /// <param name="accountInfo">Информация о учетной записи</param>
        /// <returns>Описание счета</returns>
        public static AccountInfoModel CreateAccountItem(AccountSet.AccountEntry tradeClaim, string accountInfo)
        {
            AccountInfoModel paymentWrite = new AccountInfoModel()
            {
                IsMortgage = tradeClaim.I == 3L, 
                Id = tradeClaim.A
            };

            // The shown text is built from the contact text, the entry's B field and one of two
            // resources chosen by IsMortgage. IsMortgage must therefore be set before this line.
            paymentWrite.Info = string.Format(StringTable.CachedString710(), 
                accountInfo, tradeClaim.B,
                paymentWrite.IsMortgage ? StringTable.cfd() : StringTable.cfD());

            return paymentWrite;
        }
    }
}
