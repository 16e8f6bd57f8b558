/*
 * Carries a debtor's living-wage calculation: dependent count and sums, payment receiver details,
 * document and payment dates, and a confirmation flag, all bound to camel-case JSON keys.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Debtor.ReceivingPayments;

namespace OBVEVO.Domain.Debtor
{
    public class DebtorLivingWageInfo
    {
        [JsonProperty("debtorId")]
        public string DebtorId { get; set; }

        [JsonProperty("manProcId")]
        public string ManProcId { get; set; }

        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        [JsonProperty("employeeStatus")]
        public EmployeeStatus EmployeeStatus { get; set; }

        [JsonProperty("dependentCount")]
        public int DependentCount { get; set; }

        [JsonProperty("dependentLivingWageSum")]
        public decimal DependentLivingWageSum { get; set; }

        [JsonProperty("debtorLivingWageSum")]
        public decimal DebtorLivingWageSum { get; set; }

        /// <summary>
        /// ReceivingPaymentsInfo has no initializer, so it is null unless it is set or present in
        /// the JSON.
        /// </summary>
        [JsonProperty("receivingPaymentsInfo")]
        public PaymentReceiverTabInfo ReceivingPaymentsInfo { get; set; }

        /// <summary>
        /// Both dates default to today's date as a short string in the current culture, taken when
        /// the object is constructed; deserialization keeps this default when the key is missing.
        /// </summary>
        [JsonProperty("docDate")]
        public string DocDate { get; set; } = DateTime.Now.ToShortDateString();

        [JsonProperty("paymentDate")]
        public string PaymentDate { get; set; } = DateTime.Now.ToShortDateString();

        [JsonProperty("paymentSum")]
        public decimal PaymentSum { get; set; }

        [JsonProperty("isConfirmed")]
        public bool IsConfirmed { get; set; }

        /// <summary>
        /// Субъект РФ по месту регистрации должника
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }
    }
}
