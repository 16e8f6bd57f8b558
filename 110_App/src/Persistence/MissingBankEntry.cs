namespace Persistence
{
    using OBVEVO.Domain.Bank;
    using App.Reports;

    /// <summary>
    /// Банк с ошибкой в данных.
    /// </summary>
    public class MissingBankEntry
    {
        #region Публичные свойства
        /// <summary>
        /// Gets or sets номер строки в таблице импорта с ошибкой в наименовании банка.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("lineNumber")]
        public string LineNumber
        {
            // A list of line numbers joined into text, not a single number.
            get;

            set;
        }

        /// <summary>
        /// Gets or sets наименование банка.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("importBankName")]
        public string ImportBankName
        {
            // Used as the key when ApplyFoundBanks maps chosen banks back onto records.
            get;

            set;
        }

        /// <summary>
        /// Gets or sets информация о счете, для которого указан банк.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("account")]
        public AccountRecord Account
        {
            // After OK, ApplyFoundBanks copies this record's e and F to every record with the same
            // bank name.
            get;

            set;
        }
        #endregion
    }
}
