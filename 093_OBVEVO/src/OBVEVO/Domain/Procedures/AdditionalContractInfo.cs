using Microsoft.Win32;
using Newtonsoft.Json;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.ManagerProcedure;
using System.ComponentModel;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// дополнительное соглашение
    /// </summary>
    public class AdditionalContractInfo
    {
        /// <summary>
        /// порядковый номер в списке
        /// </summary>
        [JsonProperty("numberInList")]
        public string NumberInList { get; set; }

        /// <summary>
        /// наименование стороны по сделке
        /// </summary>
        [JsonProperty("nameContract")]
        public string NameContract { get; set; }

        /// <summary>
        /// номер сделки
        /// </summary>
        [JsonProperty("numberContract")]
        public string NumberContract { get; set; }

        /// <summary>
        /// дата сделки
        /// </summary>
        [JsonProperty("dateContract")]
        public string DateContract { get; set; }

        /// <summary>
        /// дата начала оказания
        /// </summary>
        [JsonProperty("dateStart")]
        public string DateStart { get; set; }

        /// <summary>
        /// дата окнчания
        /// </summary>
        [JsonProperty("dateFinish")]
        public string DateFinish { get; set; }

        /// <summary>
        /// тип оплаты
        /// </summary>
        [JsonProperty("paymentType")]
        public string PaymentType { get; set; }

        /// <summary>
        /// сумма
        /// </summary>
        [JsonProperty("amount")]
        public string Amount { get; set; }

        /// <summary>
        /// периодичность
        /// </summary>
        [JsonProperty("regularity")]
        public string Regularity { get; set; }

        /// <summary>
        /// срок выплаты
        /// </summary>
        [JsonProperty("datePay")]
        public string DatePay { get; set; }

        /// <summary>
        /// платежные реквизиты
        /// </summary>
        [JsonProperty("paymentInfo")]
        public string PaymentInfo { get; set; }

        /// <summary>
        /// выходной день
        /// </summary>
        [JsonProperty("holidayPay")]
        public string HolidayPay { get; set; }

        /// <summary>
        /// примечания
        /// </summary>
        [JsonProperty("notes")]
        public string Notes { get; set; }

        /// <summary>
        /// категория
        /// </summary>
        [JsonProperty("category")]
        public string Category { get; set; }
    }
}
