namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
{
    /// <summary>
    /// Информация о претензии
    /// </summary>
    public class ClaimInfoModel
    {
        /// <summary>
        /// Id претензии
        /// </summary>
        [Newtonsoft.Json.JsonProperty("id")]
        public System.Guid Id { get; set; }

        /// <summary>
        /// Очередь
        /// </summary>
        [Newtonsoft.Json.JsonProperty("queue")]
        public int Queue { get; set; }
        
        /// <summary>
        /// Кредитор
        /// </summary>
        [Newtonsoft.Json.JsonProperty("creditor")]
        public string Creditor { get; set; }

        /// <summary>
        /// Назначение
        /// </summary>
        [Newtonsoft.Json.JsonProperty("appointment")]
        public string Appointment { get; set; }

        /// <summary>
        /// Сумма обеспечение
        /// </summary>
        [Newtonsoft.Json.JsonProperty("amount")]
        public decimal Amount { get; set; }

        /// <summary>
        /// Дата договора
        /// </summary>
        [Newtonsoft.Json.JsonProperty("date")]
        [Newtonsoft.Json.JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        public System.Nullable<System.DateTime> Date { get; set; }

        /// <summary>
        /// Еслии имущество с множетсвенным залогом, не первый
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isMultiCollaterals")]
        public bool IsMultiCollaterals { get; set; }

        /// <summary>
        /// История передачи
        /// </summary>
        [Newtonsoft.Json.JsonProperty("histPaid")]
        public decimal HistPaid { get; set; }
    }

    /// <summary>
    /// Модальное окно оплаты обеспечения
    /// </summary>
    public class InfoForClaimPaidModel
    {
        /// <summary>
        /// Cумма к оплате
        /// </summary>
        [Newtonsoft.Json.JsonProperty("totalAmount")]
        public decimal TotalAmount { get; set; }

        /// <summary>
        /// Итоговая сумма истории передачи
        /// </summary>
        [Newtonsoft.Json.JsonProperty("totalHistPaid")]
        public decimal TotalHistPaid { get; set; }

        /// <summary>
        /// Лист кредитор/сумма/залог или обычные имущество
        /// </summary>
        [Newtonsoft.Json.JsonProperty("claimList")]
        public System.Collections.Generic.List<ClaimInfoModel> ClaimList { get; set; }
    }
}
