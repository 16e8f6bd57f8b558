using System;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
{
    /// <summary>
    /// One selectable item as exchanged with the web page. The JSON names are the page's contract;
    /// renaming them breaks the dialog.
    /// </summary>
    public class SelectionInfo
    {
        [JsonProperty("isSelected")]
        public bool IsSelected { get; set; }

        /// <summary>
        /// True when a claim-item link exists in the database; used to find which links need adding
        /// or removing.
        /// </summary>
        [JsonProperty("inDB")] public bool InDB { get; set; }

        [JsonProperty("itemId")]
        public Guid ItemId { get; set; }

        [JsonProperty("itemName")]
        public string ItemName { get; set; }

        [JsonProperty("itemInfo")]
        public string ItemInfo { get; set; }

        /// <summary>
        /// True once the selection was changed after loading (the claim form clears it after marking the
        /// claim's own items).
        /// </summary>
        [JsonProperty("wasChange")]
        public bool wasChange { get; set; }
    }
}
