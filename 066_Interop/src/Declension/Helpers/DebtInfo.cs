/*
 * Carries one debt entry for JSON; its date and sum pass through custom converters, giving
 * "dd.MM.yyyy" dates and comma-decimal text such as "1500,00".
 */
using System;
using DomainExtensions;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

// ReSharper disable once CheckNamespace
namespace Declension.Helpers
{
    public class DebtInfo
    {
        [JsonConverter(typeof(JsonConverters.DateJsonConverter))]
        public DateTime? ReceivingDate { get; set; }

        public Interop.Elrolor.Model.CreditorModel Creditor { get; set; }

        [JsonConverter(typeof(JsonConverters.DecimalJsonConverter))]
        public decimal DebtSum { get; set; }

        /// <summary>
        /// Defaults to empty, so an unset reason is written as "" rather than null.
        /// </summary>
        public string OccurrenceReason { get; set; } = string.Empty;
    }
}
