using Newtonsoft.Json;

namespace OBVEVO.Domain.RegistryBuilding.ExtractFund
{
    /// <summary>
    /// Base money claim. It is used on its own for the entries in MonetaryClaims and is also the
    /// base of the construction-contract claim, so a property added here appears in both.
    /// </summary>
    public class ExtractFundClaim
    {
        #region Свойства json

        /// <summary>
        /// Вид денежного требования (код справочника: CALCULATION_KIND_UDZ)
        /// </summary>
        [JsonProperty("kind")]
        public string Kind { get; set; }

        /// <summary>
        /// The sum is a string, exactly as received; it is not parsed into a number here.
        /// </summary>
        [JsonProperty("sum")]
        public string Sum { get; set; }

        #endregion
    }
}
