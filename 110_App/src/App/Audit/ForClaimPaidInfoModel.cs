namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
{
    /// <summary>
    /// Описание формы оплаты обеспечения
    /// </summary>
    public class ForClaimPaidInfoModel
    {
        /// <summary>
        /// Сумма к оплате либо сумма к списанию
        /// </summary>
        [Newtonsoft.Json.JsonProperty("sumToPaid")]
        public decimal SumToPaid { get; set; }

        /// <summary>
        /// Минимальная дата продажи для расчетного счета
        /// </summary>
        [Newtonsoft.Json.JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        [Newtonsoft.Json.JsonProperty("minDatePaid")]
        public System.Nullable<System.DateTime> MinDatePaid { get; set; }

        /// <summary>
        /// Дата доступная для редактирования
        /// </summary>
        [Newtonsoft.Json.JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        [Newtonsoft.Json.JsonProperty("datePaid")]
        public System.Nullable<System.DateTime> DatePaid { get; set; }

        /// <summary>
        /// Список счетов (должник и кредиторы)
        /// </summary>
        [Newtonsoft.Json.JsonProperty("listAccount")]
        public System.Collections.Generic.List<AccountInfoModel> ListAccount { get; set; }

        /// <summary>
        /// Нужно ли создавать исходящий платеж
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isCreateRecordOutcome")]
        public bool IsCreateRecordOutcome { get; set; }

        /// <summary>
        /// Подтверждено
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isComfirmed")]
        public string IsComfirmed { get; set; }

        /// <summary>
        /// Выбранный Id счета кредитора
        /// </summary>
        [Newtonsoft.Json.JsonProperty("selectedAccountId")]
        public string SelectedAccountId { get; set; }
    }
}
