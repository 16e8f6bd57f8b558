/*
 * A record that Newtonsoft.Json maps property by property to camel-case keys. It carries debtor
 * and procedure identifiers, employee status, a dependent count, two living-wage sums,
 * payment-receiver details, document and payment dates, a payment sum, a confirmation flag and a
 * region.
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

        /// <summary>
        /// This count and the decimal sums keep their default of zero when the incoming JSON omits
        /// their keys.
        /// </summary>
        [JsonProperty("dependentCount")]
        public int DependentCount { get; set; }

        [JsonProperty("dependentLivingWageSum")]
        public decimal DependentLivingWageSum { get; set; }

        [JsonProperty("debtorLivingWageSum")]
        public decimal DebtorLivingWageSum { get; set; }

        [JsonProperty("receivingPaymentsInfo")]
        public PaymentReceiverTabInfo ReceivingPaymentsInfo { get; set; }

        /// <summary>
        /// The initializer runs at construction, so both dates default to today's date in the
        /// current culture's short pattern. Json.NET replaces them only when the JSON carries the
        /// key.
        /// </summary>
        [JsonProperty("docDate")]
        public string DocDate { get; set; } = DateTime.Now.ToShortDateString();

        [JsonProperty("paymentDate")]
        public string PaymentDate { get; set; } = DateTime.Now.ToShortDateString();

        [JsonProperty("paymentSum")]
        public decimal PaymentSum { get; set; }

        [JsonProperty("isConfirmed")]
        public bool IsConfirmed { get; set; }

        [JsonProperty("region")]
        public string Region { get; set; }
    }
}
