/*
 * JSON shape for findings about a physical-person debtor: three SelectDateInfoModel entries
 * carrying a flag, date and note, and two TypeInfoModel entries carrying a type text and note.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.FA
{
    public class InfoAboutFADebtorPhysicalModel
    {
        /// <summary>
        /// Every nested model is created up front, so a new instance, or JSON that omits the key,
        /// leaves these properties non-null.
        /// </summary>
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
}
