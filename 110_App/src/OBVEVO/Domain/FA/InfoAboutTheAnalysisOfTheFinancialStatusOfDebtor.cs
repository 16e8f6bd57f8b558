/*
 * Defines the JSON shape of a debtor's financial-status analysis. It has two optional decimal
 * values read through DecimalOrNullConverter, three entries that each pair a date with text, and
 * two text fields. The sub-objects and strings start filled, so in a default instance only the two
 * decimals and the dates are null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.FA
{
    public class InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel
    {
        [JsonProperty("bookValueProperty")]
        [JsonConverter(typeof(DecimalOrNullConverter))]
        public decimal? BookValueProperty { get; set; }

        [JsonProperty("marketValueProperty")]
        [JsonConverter(typeof(DecimalOrNullConverter))]
        public decimal? MarketValueProperty { get; set; }

        [JsonProperty("financialAnalysis")]
        public DateInfoModel FinancialAnalysis { get; set; } = new DateInfoModel();

        [JsonProperty("analysisСompleted")]
        public DateInfoModel AnalysisСompleted { get; set; } = new DateInfoModel();

        [JsonProperty("inventoryProperty")]
        public string InventoryProperty { get; set; } = string.Empty;

        [JsonProperty("propertyValuation")]
        public string PropertyValuation { get; set; } = string.Empty;

        [JsonProperty("identifyingSignsFictitiousBankruptcy")]
        public DateInfoModel IdentifyingSignsFictitiousBankruptcy { get; set; } = new DateInfoModel();
    }

    public class DateInfoModel
    {
        [JsonProperty("date")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? Date { get; set; }

        [JsonProperty("info")]
        public string Info { get; set; } = string.Empty;
    }
}
