/*
 * Describes the foundation document for a request: its type as a Declension<string> and as an
 * enum, two dates kept as preformatted strings, and the court name. CourtNameDeclension starts as
 * an empty instance, while FoundationTypeDeclension starts null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerProcedure;

namespace OBVEVO.Domain.PacketRequest
{
    public class FoundationInfo
    {
        [JsonProperty("foundationTypeDeclension")]
        public Declension<string> FoundationTypeDeclension { get; set; }
        
        [JsonProperty("foundationType")]
        public DocumentOnInproductionProcedure FoundationType { get; set; }

        [JsonProperty("foundationDate")]
        public string FoundationDate { get; set; }

        [JsonProperty("resoluteDate")]
        public string ResoluteDate { get; set; }

        [JsonProperty("courtNameDeclension")]
        public Declension<string> CourtNameDeclension { get; set; } = new Declension<string>();
    }
}
