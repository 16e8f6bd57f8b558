namespace Accounts
{
    /// <summary>
    /// Json extensions.
    /// </summary>
    public static class JsonExtensions
    {
        /// <summary>
        /// Конвертирует в json.
        /// </summary>
        public static string ToJson(this TransactionList list)
        {
            // Serializes the whole list under the "transactionList" key.
            return Newtonsoft.Json.JsonConvert.SerializeObject(list);
        }

        /// <summary>
        /// Конвертирует в json.
        /// </summary>
        public static string ToJson(this Transaction2 transaction)
        {
            // Serializes one payment with the keys given on its properties.
            return Newtonsoft.Json.JsonConvert.SerializeObject(transaction);
        }
    }
}
