/*
 * Defines the JSON shape of the analysis section for an individual debtor, written and read by
 * Newtonsoft.Json under the camel-case keys given in JsonProperty. All five sections are created
 * when the object is built, so a default instance has no null sections. SelectDateInfoModel pairs
 * a selection flag with an optional date and text. TypeInfoModel holds two texts, and both start
 * empty.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.FA
{
    public class InfoAboutFADebtorPhysicalModel
    {
        [JsonProperty("resultFA")]
        public SelectDateInfoModel ResultFA { get; set; } = new SelectDateInfoModel();

        [JsonProperty("infoAboutRestoringDebtor")]
        public TypeInfoModel InfoAboutRestoringDebtor { get; set; } = new TypeInfoModel();

        [JsonProperty("infoSufficiencyCoverPayingRemunerationAU")]
        public TypeInfoModel InfoSufficiencyCoverPayingRemunerationAU { get; set; } = new TypeInfoModel();

        [JsonProperty("identifyingSignsDeliberateBankruptcy")]
        public SelectDateInfoModel IdentifyingSignsDeliberateBankruptcy { get; set; } = new SelectDateInfoModel();

        [JsonProperty("identifyingSignsFictitiousBankruptcy")]
        public SelectDateInfoModel IdentifyingSignsFictitiousBankruptcy { get; set; } = new SelectDateInfoModel();
    }

    public class SelectDateInfoModel
    {
        [JsonProperty("isSelected")]
        public bool IsSelected { get; set; }

        /// <summary>
        /// Nullable, so the date stays null when the JSON has no "date" key. DateConverter sets the
        /// text format.
        /// </summary>
        [JsonProperty("date")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? Date { get; set; }

        [JsonProperty("info")]
        public string Info { get; set; } = string.Empty;
    }
    public class TypeInfoModel
    {
        [JsonProperty("typeText")]
        public string TypeText { get; set; } = string.Empty;

        [JsonProperty("info")]
        public string Info { get; set; } = string.Empty;
    }
}
