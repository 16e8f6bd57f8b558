namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
{
    /// <summary>
    /// Описание счета
    /// </summary>
    public class AccountInfoModel
    {
        /// <summary>
        /// Id счета
        /// </summary>
        [Newtonsoft.Json.JsonProperty("idAccount")]
        public System.Guid Id { get; set; }

        /// <summary>
        /// Информация о счете
        /// </summary>
        [Newtonsoft.Json.JsonProperty("infoAccount")]
        public string Info { get; set; }

        /// <summary>
        /// Нужно ли создавать ипотеку
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isMortgage")]
        public bool IsMortgage { get; set; }
    }
}
