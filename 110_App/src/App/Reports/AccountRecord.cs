namespace App.Reports
{
    using OBVEVO.Domain.Bank;

    /// <summary>
    /// Счет с ошибкой в данных.
    /// </summary>
    public class AccountRecord : App.Shared.d
    {
        #region Публичные свойства
        /// <summary>
        /// Gets or sets номер строки в таблице. 
        /// </summary>
        [Newtonsoft.Json.JsonProperty("lineNumber")]
        public int LineNumber
        {
            // Serialized as "lineNumber" for the page. The count is 1-based and includes a header
            // row.
            get;

            set;
        }
        #endregion
    }
}
