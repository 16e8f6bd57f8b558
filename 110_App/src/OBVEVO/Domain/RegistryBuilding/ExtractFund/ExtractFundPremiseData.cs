using Newtonsoft.Json;

namespace OBVEVO.Domain.RegistryBuilding.ExtractFund {
    /// <summary>
    /// Данные об объекте долевого строительства
    /// </summary>
    public class ExtractFundPremiseData : Premise.PremiseInfo {

        /// <summary>
        /// Building address goes with the premise data for fund extracts.
        /// </summary>
        [JsonProperty("buildingAddress")]
        public string BuildingAddress { get; set; }

        /// <summary>
        /// Not serialized; empty or null drops the suffix from the formatted costs.
        /// </summary>
        [JsonIgnore]
        public string CurrencyUnit { get; set; } = "руб.";

        /// <summary>
        /// Обрабатвыает разделитель тысяч и ед. руб. При выносе в свойства, обработано на уровне модели
        /// </summary>
        [JsonProperty("contractCostFormat")]
        public string ContractCostFormat {
            // N2 uses the current culture, e.g. 1234567.5 gives "1 234 567,50 руб." under Russian
            // settings; null cost gives null.
            get {
                if (ContractCost.HasValue) {
                    if (!string.IsNullOrEmpty(CurrencyUnit))
                        return ContractCost.Value.ToString("N2") + ' ' + CurrencyUnit;
                    else
                        return ContractCost.Value.ToString("N2");
                }
                else
                    return null;
            }
        }

        /// <summary>
        /// Обрабатвыает разделитель тысяч и ед. руб. При выносе в свойства, обработано на уровне модели
        /// </summary>
        [JsonProperty("marketCostFormat")]
        public string MarketCostFormat {
            // Same formatting rule as ContractCostFormat, applied to MarketCost.
            get {
                if (MarketCost.HasValue) {
                    if (!string.IsNullOrEmpty(CurrencyUnit))
                        return MarketCost.Value.ToString("N2") + ' ' + CurrencyUnit;
                    else
                        return MarketCost.Value.ToString("N2");
                }
                else
                    return null;
            }
        }
    }
}
