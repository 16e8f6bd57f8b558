/*
 * Extends the premise data with a building address and with costs formatted as text for JSON
 * output. ContractCost and MarketCost come from the PremiseInfo base and are nullable. The
 * currency suffix defaults to roubles, is left out of the JSON, and is added after each formatted
 * cost unless it is set to null or empty.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.RegistryBuilding.Premise;

namespace OBVEVO.Domain.RegistryBuilding.ExtractFund
{
    /// <summary>
    /// Свойства помещения и выписки
    /// </summary>
    public class ExtractFundPremiseData : PremiseInfo
    {
        /// <summary>
        /// Setting this to null or empty removes the suffix from both formatted costs.
        /// </summary>
        private string currencyUnit = "руб.";

        private string fullAddress;
        /// <summary>
        /// Адрес строеня
        /// </summary>
        [JsonProperty("buildingAddress")]
        public string BuildingAddress
        {
            get
            {
                return this.fullAddress;
            }
            set
            {
                this.fullAddress = value;
            }
        }

        /// <summary>
        /// Единица измерения
        /// </summary>
        [JsonIgnore]
        public string CurrencyUnit
        {
            get
            {
                return this.currencyUnit;
            }
            set
            {
                this.currencyUnit = value;
            }
        }

        /// <summary>
        /// Кадастровая стоимость с единицой измерения
        /// </summary>
        [JsonProperty("contractCostFormat")]
        public string ContractCostFormat
        {
            get
            {
                // N2 uses the current thread culture, so 1234.5 under an English culture becomes
                // "1,234.50 руб.".
                if (ContractCost != null)
                {
                    return !string.IsNullOrEmpty(CurrencyUnit) ? ContractCost.Value.ToString("N2") + " " + CurrencyUnit : ContractCost.Value.ToString("N2");
                }

                // Null when there is no cost, so the JSON field holds null instead of a formatted
                // zero.
                return null;
            }
        }

        /// <summary>
        /// Рыночная цена с единицой измерения
        /// </summary>
        [JsonProperty("marketCostFormat")]
        public string MarketCostFormat
        {
            get
            {
                if (MarketCost != null)
                {
                    // Same rule as the contract cost. It is read-only and is recomputed each time
                    // it is read or serialized.
                    return !string.IsNullOrEmpty(CurrencyUnit) ? MarketCost.Value.ToString("N2") + " " + CurrencyUnit : MarketCost.Value.ToString("N2");
                }
                return null;
            }
        }
    }
}
