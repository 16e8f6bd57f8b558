/*
 * Records amounts exacted on a debtor debt. Each ExactInfo ties an amount and a date to an account
 * transaction, and ExactSumWithoutTransaction holds the part of the recorded exacted sum that no
 * transaction backs. The model is either read from stored JSON or rebuilt from a debt row and
 * account transactions. In the rebuild, transactions that point at the debt and are flagged as
 * exacts become entries, and any excess of sum_exacted over their total becomes the remainder.
 * ExactInfo can also build entries from selected TransactionInfo items. SetExactInfoInTransaction
 * sets the same debtor_debt_id and is_debt_exact fields that the row factory filters on, so linked
 * transactions are picked up by a later rebuild.
 */
using Newtonsoft.Json;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebtExactModel
    {
        [JsonIgnore]
        private List<ExactInfo> _exactList = new List<ExactInfo>();

        [JsonProperty("exactList")]
        public List<ExactInfo> ExactList
        {
            get
            {
                return _exactList;
            }
            set
            {
                _exactList = value;
            }
        }

        [JsonProperty("exactSumWithoutTransaction")]
        public double ExactSumWithoutTransaction { get; set; }


        [JsonProperty("totalAmount")]
        public double TotalAmount =>
            ExactList.Sum(x => x.Amount) + ExactSumWithoutTransaction;


        public static DebtExactModel GetDebtExact(string exactJson)
        {
            if (!string.IsNullOrEmpty(exactJson))
            {
                return JsonConvert.DeserializeObject<DebtExactModel>(exactJson);
            }
            return new DebtExactModel();
        }

        public static DebtExactModel GetDebtExact(DeptorsDebtDS.DeptorsDebtRow debtRow, 
            IEnumerable<AccountDS.AccountTransactionRow> transactions)
        {
            IEnumerable<AccountDS.AccountTransactionRow> linkedTransactions = transactions
                .Where(x => x.Isdebtor_debt_idNull() ? false : x.debtor_debt_id == debtRow.ID && x.is_debt_exact);

            // A null sum_exacted counts as 0, and then no remainder can be set.
            double sumExacted = debtRow.Issum_exactedNull() ? 0 : debtRow.sum_exacted;
            double totalTransactionAmount = 0;
            DebtExactModel debtExactModel = new DebtExactModel();
            foreach (var linkedTransaction in linkedTransactions)
            {
                ExactInfo exactInfo = new ExactInfo();
                // A null payment_date leaves ExactDate null instead of reading the null column.
                if (!linkedTransaction.Ispayment_dateNull())
                {
                    exactInfo.ExactDate = linkedTransaction.payment_date;
                }
                // The transaction amount is cast to double to match Amount, and the running total
                // uses that cast value.
                exactInfo.Amount = (double)linkedTransaction.amount;
                exactInfo.TransactionId = linkedTransaction.transaction_id;

                totalTransactionAmount += exactInfo.Amount;
                debtExactModel.ExactList.Add(exactInfo);
            }
            // The remainder is set only when the recorded sum exceeds the transaction total, so it
            // is never negative. For example, sum_exacted 1000 with transactions of 300 and 200
            // gives a remainder of 500, while transactions totalling 1200 leave the remainder at
            // 0.
            if (sumExacted > 0 && sumExacted > totalTransactionAmount)
            {
                debtExactModel.ExactSumWithoutTransaction = sumExacted - totalTransactionAmount;
            }
            return debtExactModel;
        }
    }

    public static class DebtExactModelExtension
    {
        public static string GetJson(this DebtExactModel debtExactModel)
        {
            return JsonConvert.SerializeObject(debtExactModel);
        }
    }


    public class ExactInfo
    {
        [JsonIgnore]
        private DateTime? _exactDate;
        private double _amount;
        private Guid? _transactionId;

        [JsonProperty("amount")]
        public double Amount
        {
            get
            {
                return _amount;
            }

            set
            {
                _amount = value;
            }
        }

        [JsonProperty("exactDate")]
        [JsonConverter(typeof(JsonConvertorAddition.DateConverter))]
        public DateTime? ExactDate
        {
            get
            {
                // The getter drops the time of day, while the setter keeps the full value. Reads,
                // including JSON output through the date converter, therefore see only the date.
                return _exactDate?.Date;
            }

            set
            {
                _exactDate = value;
            }
        }

        [JsonProperty("transactionId")]
        public Guid? TransactionId
        {
            get
            {
                return _transactionId;
            }

            set
            {
                _transactionId = value;
            }
        }

        public static IEnumerable<ExactInfo> GetExactInfoList(IEnumerable<TransactionInfo> transactions)
        {
            List<ExactInfo> exactList = new List<ExactInfo>();

            // Only transactions with Selected set become entries, and each copies the date, ID and
            // amount directly.
            foreach (var transaction in transactions.Where(x => x.Selected))
            {
                ExactInfo exactInfo = new ExactInfo();
                exactInfo.ExactDate = transaction.PaymentDate;
                exactInfo.TransactionId = transaction.TransactionId;
                exactInfo.Amount = (double)transaction.Amount;
                exactList.Add(exactInfo);
            }
            return exactList;
        }

        public static void SetExactInfoInTransaction(IEnumerable<ExactInfo> exacts, 
            IEnumerable<AccountDS.AccountTransactionRow> transactionList, Guid debtorDebtId)
        {
            // Entries without a TransactionId are skipped. Each remaining entry links the first
            // row with the same transaction_id, and entries with no matching row are ignored. The
            // rows are modified in place.
            foreach (var exact in exacts.Where(x => x.TransactionId.HasValue))
            {
                var transaction = transactionList.FirstOrDefault(x => x.transaction_id == exact.TransactionId);
                if (transaction != null)
                {
                    transaction.debtor_debt_id = debtorDebtId;
                    transaction.is_debt_exact = true;
                }
            }
        }
    }
}
