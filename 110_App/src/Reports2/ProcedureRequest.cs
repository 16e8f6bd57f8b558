/*
 * Request payload pairing a procedure type string with an array of PlanSection documents, under
 * Cyrillic JSON keys.
 */
using Newtonsoft.Json;

namespace Reports2
{
    public class ProcedureRequest
    {
        [JsonProperty("ТипПроцедуры")]
        public string ProcedureType { get; set; } // Тип процедуры

        [JsonProperty("СписокДокументов")]
        public global::App.Forms2.PlanSection[] Documents { get; set; } // список документов
    }
}
