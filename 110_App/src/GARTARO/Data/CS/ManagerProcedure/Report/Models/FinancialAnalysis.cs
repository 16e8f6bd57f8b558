using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Payload for updating financial analysis details; the JSON keys are fixed by the attributes,
    /// so renaming the properties does not change the wire format.
    /// </summary>
    public class ОбновлениеСведенийФА
    {
        [JsonProperty("фа")]
        public СведенияОФинансовомАнализе ФА { get; set; }
        /// <summary>
        /// Unit label for the amounts, carried as text alongside the analysis rather than applied
        /// to its numbers here.
        /// </summary>
        [JsonProperty("Суммы_указаны_в")]
        public string СуммыУказаныВ { get; set; }
    }

    /// <summary>
    /// Pairs the analysis details with their results; with no JsonProperty attributes, the property
    /// names are the JSON keys.
    /// </summary>
    public class Финанализ
    {
        public СведенияОФинансовомАнализе СведенияФА { get; set; }
        public РезультатыФинанализа Результаты { get; set; }
    }
}
