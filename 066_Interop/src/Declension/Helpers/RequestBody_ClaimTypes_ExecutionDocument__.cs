/*
 * Shapes one creditor claim record for JSON. Dates and sums use custom converters, while two enum
 * values are hidden and replaced by the text of their EfrsbValue attribute, read through
 * GetEfrsbValue. The attribute class declared after it supplies that text.
 */
using System;
using Classifiers;
using DomainExtensions;
using Hashing;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

// ReSharper disable once CheckNamespace
namespace Declension.Helpers
{
    internal class DebtRecord
    {
        [JsonConverter(typeof(JsonConverters.DateJsonConverter))]
        public DateTime DateIn { get; set; }

        public Interop.Elrolor.Model.CreditorModel Creditor { get; set; }

        [JsonConverter(typeof(JsonConverters.DecimalJsonConverter))]
        public decimal PrincipalDebtSum { get; set; }

        [JsonConverter(typeof(JsonConverters.DecimalJsonConverter))]
        public decimal FinancialSanctionsSum { get; set; }

        public string OccurrenceReason { get; set; }

        public bool IsArrearsWagesSeverancePay { get; set; }

        [JsonIgnore]
        public App.Declension.Extensions.CreditorQueue OrderOfExecutionType { get; set; }

        /// <summary>
        /// Computed on each serialization from OrderOfExecutionType; a member without an EfrsbValue
        /// attribute writes "" under "OrderOfExecutionText".
        /// </summary>
        [JsonProperty("OrderOfExecutionText")]
        public string GetOrderOfExecutionTypeText => OrderOfExecutionType.GetEfrsbValue();

        [JsonIgnore]
        public Answers.AnswerOption SecurityCollateralType { get; set; }

        /// <summary>
        /// Same pattern as the order text: the attribute text of SecurityCollateralType goes out as
        /// "SecurityCollateralText", or "" when the member has no attribute.
        /// </summary>
        [JsonProperty("SecurityCollateralText")]
        public string GetSecurityCollateralTypeText => SecurityCollateralType.GetEfrsbValue();

        [JsonConverter(typeof(JsonConverters.DecimalJsonConverter))]
        public decimal ClaimsSecuredCollateralSum { get; set; }

        [JsonConverter(typeof(JsonConverters.DecimalJsonConverter))]
        public decimal StatedClaimAmountSum { get; set; }

    }
}

namespace DomainExtensions
{
    internal class EfrsbValueAttribute : Attribute
    {
        public string EfrsbValue { get; private set; }

        /// <summary>
        /// Without an argument the value is empty, and GetEfrsbValue returns it as is.
        /// </summary>
        public EfrsbValueAttribute()
        {
            EfrsbValue = string.Empty;
        }

        public EfrsbValueAttribute(string efrsbValue)
        {
            EfrsbValue = efrsbValue;
        }
    }
}
