namespace Persistence
{
    using App.Reports;

    /// <summary>
    /// Итоги обработки счетов в ходе импорта.
    /// </summary>
    public class ImportResult
    {
        #region Публичные свойства
        /// <summary>
        /// Gets or sets список загруженных счетов с ошибками.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("notFoundBanks")]
        public MissingBankEntry[] NotFoundBanks
        {
            // Property names are fixed by JsonProperty because the browser page reads and writes
            // this object as JSON. One entry is kept per distinct bank name.
            get;

            set;
        }

        /// <summary>
        /// Gets or sets список загруженных счетов без даты закрытия.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("withMissingCloseDate")]
        public AccountRecord[] WithMissingCloseDate
        {
            // Records from the repository's Delete group.
            get;

            set;
        }

        /// <summary>
        /// Gets or sets счета оставшиеся активными, когда дата открытия одноименного счета раньше даты открытия.
        /// существующего в документации счета.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("addedEarlyAccounts")]
        public AccountRecord[] AddedEarlyAccounts
        {
            // Records from the repository's Share group.
            get;

            set;
        }

        /// <summary>
        /// Gets or sets количество счетов, в которые успешно добавлены действия.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("successCount")]
        public int SuccessCount
        {
            // Only a count of the Read group is sent, not the records themselves.
            get;

            set;
        }
        #endregion
    }
}
