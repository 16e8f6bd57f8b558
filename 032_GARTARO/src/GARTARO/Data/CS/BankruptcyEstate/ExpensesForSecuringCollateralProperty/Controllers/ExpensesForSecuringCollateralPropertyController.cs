/*
 * Collects data for paying off creditor claims secured by collateral and writes those payoffs to
 * the database. OpenFormExpensesForSecuringCollateralProperty opens the payoff dialog and returns
 * its result only when it is confirmed. The list helpers turn stored item-to-claim links or
 * registry rows into ClaimInfoModel objects and total their amounts and paid sums.
 * TryCreatePaidCurClaim runs in one database transaction on the shared connection. For each claim
 * with an unpaid remainder it writes a claim-history row and, when an outcome record is requested,
 * an account transaction row, or a transfer pair when the claim's own payment came from the
 * own-funds account.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Forms;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.Data.CS.ItemListCreditorClaim.BO;
using GARTARO.Data.CS.ItemListCreditorClaim.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.Domain;
using log4net;

namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers
{
    public class ExpensesForSecuringCollateralPropertyController
    {
        /// <summary>
        /// Shared logger, written to only by the catch block of TryCreatePaidCurClaim.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(ExpensesForSecuringCollateralPropertyController));

        /// <summary>
        /// Возвращает информацию о погашении, если она обновлена, иначе null
        /// </summary>
        /// <returns></returns>
        public static InfoForClaimPaidModel OpenFormExpensesForSecuringCollateralProperty(Guid manProcId, Guid itemId, InfoForClaimPaidModel infoForClaimPaid, IExpensesForSecuringCollateralProperty bridge, string licenseId, DateTime maxSupportDate, IDebtorAccountBridge debtorAccountBridge, Guid debtorId, Guid userId, IWin32Window owner = null)
        {
            // The using block disposes the form after the modal dialog closes, so its result must
            // be read inside the block.
            using (FormExpensesForSecuringCollateralProperty form = new FormExpensesForSecuringCollateralProperty(manProcId, itemId, infoForClaimPaid, bridge, licenseId, maxSupportDate, debtorAccountBridge, debtorId, userId))
            {
                form.ShowDialog(owner);

                // Any result other than OK, including closing the window, returns null, so the
                // caller's existing model stays as it was.
                if (form.DialogResult == DialogResult.OK)
                {
                    return form.GetClaimPaidInfoModel;
                }
                return null;
            }
        }

        /// <summary>
        /// Builds one ClaimInfoModel for each claim linked to the item, in the order
        /// ItemListCreditorClaimBO returns the links.
        /// </summary>
        public static IEnumerable<ClaimInfoModel> GetClaimListByItemId(Guid itemId)
        {
            var list = new List<ClaimInfoModel>();
            var dataList = ItemListCreditorClaimBO.GetAllWithInfoByitemId(itemId);
            
            foreach (var modelData in dataList)
            {
                // A claim linked to more than one item is flagged as backed by several
                // collaterals.
                var countClaimInfo = ItemListCreditorClaimBO.GetCountByClaimId(modelData.ClaimId);

                var info = GetClaimInfo(modelData);
                info.IsMultiCollaterals = countClaimInfo > 1;
                // This replaces the HistPaid copied from the link row with the total summed over
                // the claim's history.
                info.HistPaid = ItemListCreditorClaimBO.GetSumHistByClaimId(modelData.ClaimId);

                list.Add(info);
            }

            return list;
        }

        // Получаем информацию по списку требований
        public static InfoForClaimPaidModel GetInfoClaimPaidByClaimList(List<ClaimInfoModel> claimInfoList)
        {
            // An empty list yields a model with an empty ClaimList and both totals at zero.
            InfoForClaimPaidModel forClaimPaidInfo = new InfoForClaimPaidModel();

            decimal totalHistPaid = 0;
            decimal totalAmount = 0;

            // Заполняем суммы по погашению и их сумму
            foreach (ClaimInfoModel item in claimInfoList)
            {
                totalHistPaid += item.HistPaid;
                totalAmount += item.Amount;
            }

            // The caller's list is stored by reference, so later changes to its items show up in
            // the model.
            forClaimPaidInfo.ClaimList = claimInfoList;
            forClaimPaidInfo.TotalHistPaid = totalHistPaid;
            forClaimPaidInfo.TotalAmount = totalAmount;

            return forClaimPaidInfo;
        }

        /// <summary>
        /// Актуализируем список свойств InfoForClaimPaidModel
        /// </summary>
        /// <param name="infoForClaimPaid"></param>
        public static void UpdateHistPaidForClaimList(InfoForClaimPaidModel infoForClaimPaid)
        {
            // Recomputes the totals from the current ClaimList. For example, after
            // TryCreatePaidCurClaim has set HistPaid to Amount on every claim of this list,
            // TotalHistPaid becomes equal to TotalAmount.
            decimal totalHistPaid = 0;
            decimal totalAmount = 0;

            foreach (var newInfo in infoForClaimPaid.ClaimList)
            {
                totalAmount += newInfo.Amount;
                totalHistPaid += newInfo.HistPaid;
            }

            infoForClaimPaid.TotalHistPaid = totalHistPaid;
            infoForClaimPaid.TotalAmount = totalAmount;
        }

        /// <summary>
        /// The claim fields and HistPaid come straight from the joined link row, while the
        /// multi-collateral flag needs one extra count query.
        /// </summary>
        public static ClaimInfoModel GetClaimInfo(ItemAndClaimInfoModel modelData)
        {
            long count = ItemListCreditorClaimBO.GetCountByClaimId(modelData.ClaimId);

            return new ClaimInfoModel
            {
                Id = modelData.ClaimId,
                Queue = modelData.ClaimQueue,
                Creditor = modelData.ClaimCreditor,
                Appointment = modelData.ClaimAppointment,
                Amount = modelData.ClaimAmount,
                Date = modelData.ClaimDate,
                IsMultiCollaterals = count > 1,
                HistPaid = modelData.HistPaid,
            };
        }

        /// <summary>
        /// Null queue, name and commitment columns fall back to 0 and empty strings, and HistPaid
        /// is summed from the claim's stored history.
        /// </summary>
        public static ClaimInfoModel GetClaimInfo(CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            long count = ItemListCreditorClaimBO.GetCountByClaimId(claimRow.claim_id);

            return new ClaimInfoModel
            {
                Id = claimRow.claim_id,
                Queue = claimRow.Is_queueNull() ? 0 : claimRow._queue,
                Creditor = claimRow.Is_nameNull() ? string.Empty : claimRow._name,
                Appointment = claimRow.IscommitmentNull() ? string.Empty : claimRow.commitment,
                Amount = claimRow.claim_sum,
                Date = claimRow.claim_date,
                IsMultiCollaterals = count > 1,
                HistPaid = ItemListCreditorClaimBO.GetSumHistByClaimId(claimRow.claim_id),
            };
        }

        /// <summary>
        /// Every query and save below passes this transaction, so either all history and account
        /// rows are stored or none are.
        /// </summary>
        public static void TryCreatePaidCurClaim(Guid manProcId, IEnumerable<ClaimInfoModel> claimList, ForClaimPaidInfoModel forClaimPaidInfo, IWin32Window owner = null)
        {
            // ReadCommitted transaction on the shared connection. It is either committed at the
            // end or rolled back on the early return or in the catch block.
            IDbTransaction transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted);

            try
            {
                CreditorRegistryDS creditorRegistryDS = new CreditorRegistryDS();

                // The first account in the OwnFoundsAU group, or null when the procedure has none;
                // it is only used to spot and build transfers.
                AccountDS.AccountRow accForOtherDistributionAccount =
                    AccountBO.GetAll(manProcId, transaction).Account.FirstOrDefault(a =>
                        !a.Isaccount_groupNull() && a.account_group.Equals((int)AccountingGroupsEnum.OwnFoundsAU));

                // Takes the manager of the procedure's first ManagerProcedure row. Its name is
                // later matched against creditor names.
                string managerNameRtrim =
                    ManagerBO.GetManagerName(
                        ManagerProcedureBO.GetByManProcId(manProcId, transaction).ManagerProcedure[0].manager_id,
                        false, null, false, transaction);
                
                AccountDS saveDataForAccTransaction = new AccountDS();

                // Сохраняем выбранные значения с формы
                var paidDate = forClaimPaidInfo.DatePaid.Value;
                // Stays Guid.Empty unless an outcome record is requested with a non-empty selected
                // account.
                Guid selectedAccountId = Guid.Empty;

                var isCreateRecordOutcome = forClaimPaidInfo.IsCreateRecordOutcome;
                if (isCreateRecordOutcome && forClaimPaidInfo.SelectedAccountId != "")
                {
                    selectedAccountId = new Guid(forClaimPaidInfo.SelectedAccountId);
                }

                DeptorAccountDS.DeptorAccountRow deptorAccount =
                    DeptorAccountBO.GetById(selectedAccountId, transaction).DeptorAccount.FirstOrDefault();

                var accountingGroupsEnum = AccountingGroupsEnum.Mortgage;

                // A debtor account of the Main type moves the payment to the DebtorsFounds group.
                // In every other case, including when no account row is found, the Mortgage group
                // is used.
                if (deptorAccount != null && deptorAccount.account_type == (int)DBCommon.AccountTypeEnum.Main)
                    accountingGroupsEnum = AccountingGroupsEnum.DebtorsFounds;

                AccountDS.AccountRow accountDepositAccountRow = AccountBO //счет учетной группы
                    .GetByGroupAndManprocId(manProcId, accountingGroupsEnum, transaction).Account.FirstOrDefault();

                // A missing group only matters when outcome rows are requested, because only that
                // branch uses its account_id. The alert is followed by a rollback, and nothing is
                // saved.
                if (accountDepositAccountRow == null && isCreateRecordOutcome)
                {
                    isCreateRecordOutcome = false;
                    Alert.Info(owner, "Не найдена учетная группа. Обратитесь в службу технической поддержки для восстановления");
                    transaction?.Rollback();
                    return;
                }

                #region Формирование удостоверительных записей

                foreach (var claimRow in claimList)
                {
                    // The payoff is the unpaid remainder. For example, Amount 1000 and HistPaid
                    // 400 give sumPaid 600 and a sum_rest of 0. Only an exact zero is skipped.
                    var sumPaid = claimRow.Amount - claimRow.HistPaid;

                    if (sumPaid == decimal.Zero)
                    {
                        continue;
                    }

                    //Формирование строки о погашении
                    CreditorClaimBO.GetById(claimRow.Id, creditorRegistryDS, transaction);
                    CreditorRegistryDS.CreditorClaimHistoryRow newCreditorClaimHistory = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(creditorRegistryDS);
                    
                    newCreditorClaimHistory.claim_id = claimRow.Id;
                    newCreditorClaimHistory.sum_paid = sumPaid;
                    newCreditorClaimHistory.sum_rest = 0;
                    newCreditorClaimHistory.date_paid = paidDate;
                    newCreditorClaimHistory.date_in = paidDate;

                    // This changes the caller's model before the commit, and the change stays even
                    // if the transaction is later rolled back.
                    claimRow.HistPaid = claimRow.Amount;

                    // Without an outcome record, only the history row is queued.
                    if (!isCreateRecordOutcome)
                    {
                        creditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(newCreditorClaimHistory);
                    }
                    else
                    {
                        // The claim row was loaded into creditorRegistryDS by
                        // CreditorClaimBO.GetById above. Its queue, commitment and linked
                        // transaction decide how the account row is filled.
                        CreditorRegistryDS.CreditorClaimRow creditorClaim =
                            creditorRegistryDS.CreditorClaim.FirstOrDefault(c => c.claim_id == claimRow.Id);

                        #region Добавляем расходную запись о списании из учетной группы в пользу ЗКР

                        AccountDS.AccountTransactionRow newAccountTransaction =
                            AccountTransactionBO.NewAccountTransactionRow(saveDataForAccTransaction);

                        // The outcome amount is stored as a negative number, so 600 becomes
                        // "-600".
                        DBCommon.SetDbValue(
                            newAccountTransaction,
                            "amount",
                            "-" + sumPaid.ToString(),
                            DBCommon.DBTypeEnum.Decimal);
                        newAccountTransaction.payment_date = paidDate;
                        newAccountTransaction.transaction_id = Guid.NewGuid();

                        // The history row refers to the generated transaction_id, which links the
                        // payoff to its account row once both are saved.
                        newCreditorClaimHistory.outcome_id = newAccountTransaction.transaction_id; // Ссылка на временный id транзакции

                        creditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(newCreditorClaimHistory);

                        #region Заполняем полей в погашении

                        // Queues 11 to 15 are current claims. Their category is the claim's
                        // commitment when there is one, and otherwise generated text. The
                        // subcategory is always generated text.
                        bool isCurQueue = creditorClaim._queue >= 11 && creditorClaim._queue <= 15; // для текущих
                        //Заполняем поле описание назначение
                        if (isCurQueue)
                        {
                            if (!string.IsNullOrEmpty(creditorClaim.commitment))
                            {
                                newAccountTransaction.category = creditorClaim.commitment;
                            }
                            else
                            {
                                newAccountTransaction.category = CreateDescriptionPayment(creditorClaim._queue - (int)OldClaimQueueEnum.Current, isCurQueue);
                            }

                            newAccountTransaction.subcategory = CreateDescriptionPayment(creditorClaim._queue - (int)OldClaimQueueEnum.Current, isCurQueue);
                        }
                        else if (creditorClaim._queue >= (int)ClaimQueueEnum.FirstQueue 
                                 && creditorClaim._queue <= (int)ClaimQueueEnum.ThirdQueue)
                        {
                            newAccountTransaction.category = CreateDescriptionPayment(creditorClaim._queue, isCurQueue);
                            newAccountTransaction.subcategory = CreateDescriptionPayment(creditorClaim._queue, isCurQueue);
                        }

                        #endregion

                        // A claim with no linked payment gets a plain outcome from the group's
                        // account right away, tied to the selected debtor account when one was
                        // chosen.
                        if (creditorClaim.Istransaction_idNull() || creditorClaim.transaction_id.Equals(Guid.Empty))
                        {
                            newAccountTransaction.transaction_type = (int)DBCommon.AccountingTypeEnum.Outcome;
                            newAccountTransaction.payer = claimRow.Creditor;
                            newAccountTransaction.account_id = accountDepositAccountRow.account_id;

                            if (!string.IsNullOrEmpty(forClaimPaidInfo.SelectedAccountId)) //получаем ID лицевого счета
                                newAccountTransaction.deptor_account_id = new Guid(forClaimPaidInfo.SelectedAccountId);
                        }

                        newAccountTransaction.cur_claim_id = claimRow.Id;
                        // Only the exact string "подтвержденные" marks the outcome as confirmed.
                        newAccountTransaction.outcome_is_confirmed = forClaimPaidInfo.IsComfirmed == "подтвержденные" ? true : false;
                        newAccountTransaction.transaction_date = paidDate;

                        saveDataForAccTransaction.AccountTransaction.AddAccountTransactionRow(newAccountTransaction);
                        #endregion


                        //Работа с Транающией платежом
                        if (!creditorClaim.Istransaction_idNull())
                        {
                            if (!creditorClaim.transaction_id.Equals(Guid.Empty))
                            {
                                var accTrans = AccountTransactionBO.GetById(creditorClaim.transaction_id, transaction).AccountTransaction;
                                if (accTrans.Any())
                                {
                                    var thisAccTrans = accTrans[0];

                                    // This is a substring test, so the creditor name only has to
                                    // contain the manager's name.
                                    bool isCompareAccountsPayment = claimRow.Creditor.Contains(managerNameRtrim);
                                    if (accForOtherDistributionAccount != null && thisAccTrans.account_id.Equals(accForOtherDistributionAccount.account_id) && isCompareAccountsPayment)  // Если платеж из счета "Другие счета для расчетов"
                                    {
                                        //Перенос дс
                                        newAccountTransaction.merge_id = Guid.NewGuid();
                                        // The second row of the transfer pair shares merge_id with
                                        // the first and stays on the group's account.
                                        AccountDS.AccountTransactionRow newAccountTransactionRecord =
                                            saveDataForAccTransaction.AccountTransaction.NewAccountTransactionRow();
                                        newAccountTransactionRecord.transaction_id = Guid.NewGuid();

                                        if (!newAccountTransaction.IsnotesNull() && !newAccountTransaction.notes.Equals(string.Empty))
                                        {
                                            newAccountTransaction.notes +=
                                                ", перенос д/с создан из погашения текущего требования";
                                        }
                                        else
                                        {
                                            newAccountTransaction.notes =
                                                "Перенос д/с создан из погашения текущего требования";
                                        }

                                        newAccountTransactionRecord.transaction_date =
                                            newAccountTransaction.transaction_date;
                                        // This copies the negative amount before the overwrite
                                        // below. For sumPaid 600, this row keeps -600 on the
                                        // group's account, and the original row gets +600 on the
                                        // own-funds account.
                                        newAccountTransactionRecord.amount = newAccountTransaction.amount;
                                        newAccountTransactionRecord.payment_date =
                                            newAccountTransaction.payment_date;
                                        newAccountTransactionRecord.date_created =
                                            newAccountTransaction.date_created;
                                        newAccountTransactionRecord.merge_id = newAccountTransaction.merge_id;
                                        newAccountTransactionRecord.category = newAccountTransaction.category;
                                        newAccountTransactionRecord.subcategory = newAccountTransaction.subcategory;
                                        newAccountTransactionRecord.notes = newAccountTransaction.notes;
                                        newAccountTransactionRecord.transaction_type =
                                            (int)DBCommon.AccountingTypeEnum.Transfer; //Перенос д/с
                                        newAccountTransaction.transaction_type = (int)DBCommon.AccountingTypeEnum.Transfer;

                                        newAccountTransactionRecord.cur_claim_id = claimRow.Id;
                                        newAccountTransactionRecord.account_id = accountDepositAccountRow.account_id;

                                        // This overwrites the negative remainder set earlier with
                                        // the same remainder, taken as a positive value.
                                        DBCommon.SetDbValue(newAccountTransaction,
                                            "amount",
                                            sumPaid.ToString(),
                                            DBCommon.DBTypeEnum.Decimal);

                                        if (accForOtherDistributionAccount != null)
                                            newAccountTransaction.account_id = accForOtherDistributionAccount.account_id;

                                        saveDataForAccTransaction.AccountTransaction.AddAccountTransactionRow(
                                            newAccountTransactionRecord);
                                    }
                                }

                                //Расходная запись д/с
                                if (newAccountTransaction.Istransaction_typeNull())
                                {
                                    newAccountTransaction.transaction_type = (int)DBCommon.AccountingTypeEnum.Outcome;
                                    newAccountTransaction.account_id = accountDepositAccountRow.account_id;
                                    if (deptorAccount != null)
                                        newAccountTransaction.deptor_account_id = deptorAccount.deptor_account_id;
                                }
                            }
                        }
                    }
                }

                #endregion

                // Account rows are written before the history rows that hold their ids in
                // outcome_id.
                if (saveDataForAccTransaction.AccountTransaction.Count > 0)
                {
                    AccountTransactionBO.UpdateAll(saveDataForAccTransaction, transaction);
                }

                // Сохраняем удостоверительные записи
                if (creditorRegistryDS.CreditorClaimHistory.Count > 0)
                {
                    CreditorClaimHistoryBO.Create(creditorRegistryDS, transaction);
                }

                // Setting the variable to null after the commit keeps the catch block from rolling
                // back a committed transaction.
                transaction.Commit();
                transaction = null;
            }
            catch (Exception ex)
            {
                // Any failure undoes every write made so far. The error is logged and shown, but
                // not thrown again, so the caller only sees that nothing was saved.
                transaction?.Rollback();

                Log.Error("Произошла ошибка при создании погашений", ex);
                Alert.Error("Произошла ошибка при создании погашений", ex);
            }
        }

        /// <summary>
        /// получить наименование очереди приоритетов
        /// </summary>
        /// <param name="queueNumber">смещение до нужной очереди</param>
        /// <param name="queue">использовать новую или старую очередь</param>
        /// <returns>наименование очереди приоритетов</returns>
        private static string CreateDescriptionPayment(int queueNumber, bool queue)
        {
            // Only queue numbers from 1 to 5 have a word here. Any other value makes the index
            // fall outside the array.
            string[] strOrders = new[] { "первой", "второй", "третьей", "четвёртой", "пятой" };
            // queueNumber must be between 1 and 5; for example 2 gives "второй". The flag picks
            // the current-claim wording or the ordinary-claim wording.
            return $"{String.Format(queue ? "Погашение текущего требований {0} очереди" : "Погашение требовния {0} очереди", strOrders[queueNumber - 1])}";
        }
    }
}
