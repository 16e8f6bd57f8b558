/*
 * JSON model for a debtor's financial-status analysis: dated notes for the analysis, its
 * completion and fictitious-bankruptcy signs, free-text inventory and valuation, and two optional
 * property amounts.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.FA
{
    public class InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel
    {
        [JsonProperty("financialAnalysis")]
        public DateInfoModel FinancialAnalysis { get; set; } = new DateInfoModel();

        /// <summary>
        /// The JSON key spells "Сompleted" with a Cyrillic first letter, so JSON read or written
        /// elsewhere must use that exact character to bind to this property.
        /// </summary>
        [JsonProperty("analysisСompleted")]
        public DateInfoModel AnalysisСompleted { get; set; } = new DateInfoModel();

        [JsonProperty("inventoryProperty")]
        public string InventoryProperty { get; set; } = string.Empty;

        /// <summary>
        /// Both amounts are nullable so an absent value stays null rather than 0; their JSON form
        /// passes through Decimal24Converter.
        /// </summary>
        [JsonConverter(typeof(Decimal24Converter))]
        [JsonProperty("bookValueProperty")]
        public decimal? BookValueProperty { get; set; }

        [JsonConverter(typeof(Decimal24Converter))]
        [JsonProperty("marketValueProperty")]
        public decimal? MarketValueProperty { get; set; }

        [JsonProperty("propertyValuation")]
        public string PropertyValuation { get; set; } = string.Empty;

        [JsonProperty("identifyingSignsFictitiousBankruptcy")]
        public DateInfoModel IdentifyingSignsFictitiousBankruptcy { get; set; } = new DateInfoModel();
    }
}
