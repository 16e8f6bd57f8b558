using Newtonsoft.Json;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Manager.ManagerData;

namespace GARTARO.Data.CS.BuildingDeveloper.Document
{
    /// <summary>
    /// Class containing static data for document of Building registry extraction for Fund of territories development
    /// </summary>
    public class ExtractFundStaticData
    {
        /// <summary>
        /// Gets or sets debtor data
        /// </summary>
        [JsonProperty("debtor")]
        public DebtorFullInfo Debtor { get; set; }

        /// <summary>
        /// Gets or sets manager data
        /// </summary>
        [JsonProperty("manager")]
        public ManagerFullInfo Manager { get; set; }

        /// <summary>
        /// Gets or sets procedure data
        /// </summary>
        [JsonProperty("managerType")]
        public string ManagerType { get; set; }
    }
}
