namespace App.Audit
{
    /// <summary>
    /// Описание счета
    /// </summary>
    public class AccountItem2
    {
        /// <summary>
        /// Id счета
        /// </summary>
        [Newtonsoft.Json.JsonProperty("idAccount")]
        public System.Guid IdAccount { get; set; }

        /// <summary>
        /// Информация о счете
        /// </summary>
        [Newtonsoft.Json.JsonProperty("infoAccount")]
        public string InfoAccount { get; set; }

        /// <summary>
        /// Нужно ли создавать ипотеку
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isMortgage")]
        public bool IsMortgage { get; set; }
    }
}
