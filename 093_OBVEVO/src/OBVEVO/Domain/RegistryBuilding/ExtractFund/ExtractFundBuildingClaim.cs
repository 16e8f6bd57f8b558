using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.RegistryBuilding.ExtractFund
{
    /// <summary>
    /// Требование по ДДУ, см. ExtractFundClaims
    /// </summary>
    public class ExtractFundBuildingClaim : ExtractFundClaim
    {

        #region Свойства json

        /// <summary>
        /// Kept as raw strings, like Sum in the base class; any numeric parsing is up to whoever
        /// reads them.
        /// </summary>
        [JsonProperty("rest")]
        public string Rest { get; set; }

        [JsonProperty("reason")]
        public string Reason { get; set; }

        /// <summary>
        /// Данные о ДДУ, по которому фиксируются неустойки
        /// </summary>
        [JsonProperty("premiseData")]
        public ExtractFundPremiseData PremiseData { get; set; }

        /// <summary>
        /// Денежные требования, виды: Неустойка|Компенсация уменьшения цены|Стоимость устранения недостатков
        /// </summary>
        [JsonProperty("monetaryClaims")]
        public List<ExtractFundClaim> MonetaryClaims
        {
            // The backing list starts empty, so a missing "monetaryClaims" key still leaves a list
            // to iterate. An explicit JSON null, however, sets it to null.
            get { return _monetaryClaims; }
            set { _monetaryClaims = value; }
        }
        private List<ExtractFundClaim> _monetaryClaims = new List<ExtractFundClaim>();

        #endregion
    }
}
