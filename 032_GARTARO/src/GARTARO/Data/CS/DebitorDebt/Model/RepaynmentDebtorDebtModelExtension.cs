namespace GARTARO.Data.CS.DebitorDebt.Model
{
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;

    /// <summary>
    /// Класс расширения <see cref="RepaynmentDebtorDebtModel"/>.
    /// </summary>
    public static class RepaynmentDebtorDebtModelExtension
    {
        /// <summary>
        /// Получить сериализованное в JSON представление информации о дебиторской задолженности.
        /// </summary>
        /// <param name="repaynmentDebtorDebtModel">Модель дебиторской задолженности.</param>
        /// <returns>Строковое представление в формате JSON для <see cref="RepaynmentDebtorDebtModel"/>.</returns>
        public static string GetJson(this RepaynmentDebtorDebtModel repaynmentDebtorDebtModel)
        {
            // Serializes with default settings, so TotalAmount is written as "totalAmount" as
            // well.
            return JsonConvert.SerializeObject(repaynmentDebtorDebtModel);
        }

        /// <summary>
        /// Получить список транзакций, относящихся к погашению дебиторской задолженности.
        /// </summary>
        /// <param name="transactions">Список выбранных транзакций.</param>
        /// <returns>Список транзакций, относящихся к погашению дебиторской задолженности.</returns>
        public static IEnumerable<RepaynmentInfo> GetRepaynmentInfoList(this IEnumerable<TransactionInfo> transactions)
        {
            // Builds repayments from the transactions the user ticked; unticked ones are skipped
            // and an empty input gives an empty list.
            List<RepaynmentInfo> result = new List<RepaynmentInfo>();

            foreach (var transactionInfo in transactions.Where(g => g.Selected))
            {
                RepaynmentInfo repaymentInfo = new RepaynmentInfo();
                repaymentInfo.Date = transactionInfo.PaymentDate;
                repaymentInfo.IdIncome = transactionInfo.TransactionId;
                // Decimal amount is converted to double to match RepaynmentInfo.Sum.
                repaymentInfo.Sum = (double)transactionInfo.Amount;

                result.Add(repaymentInfo);
            }

            return result;
        }
    }
}
