namespace GARTARO.Data.CS.DebitorDebt.Model
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс расширения <see cref="TransactionModel"/> и <see cref="TransactionInfo"/>.
    /// </summary>
    public static class TransactionModelExtension
    {
        /// <summary>
        /// Получить сериализованное в <see cref="string"/> представление модели транзакций.
        /// </summary>
        /// <param name="transactionModel">Модель транзакций.</param>
        /// <returns>JSON представление транзакции.</returns>
        public static string GetJson(this TransactionModel transactionModel)
        {
            // Default settings; a null TransactionList is written as null.
            return JsonConvert.SerializeObject(transactionModel);
        }

        /// <summary>
        /// Получить сериализованное в <see cref="string"/> представление информации о транзакции.
        /// </summary>
        /// <param name="transactionInfo">Информация о транзакции.</param>
        /// <returns>JSON представление транзакции.</returns>
        public static string GetJson(this TransactionInfo transactionInfo)
        {
            // PaymentDate goes through DateConverter, so only the date part reaches the JSON.
            return JsonConvert.SerializeObject(transactionInfo);
        }
    }
}
