/*
 * Switches for which report sections to show, read from JSON under Russian keys, with CheckboxName
 * tying most flags to a named checkbox. A key absent from the JSON leaves its flag false.
 */
using Newtonsoft.Json;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    public class OtherDataN : IOtherData
    {
        [CheckboxName("cbNExprense")]
        [JsonProperty(PropertyName = "Расходы_на_процедуру")]
        public bool ShowExpenseSection { get; set; }

        [CheckboxName("cbNCurrent")]
        [JsonProperty(PropertyName = "Текущие_требования")]
        public bool ShowCurrentClaimsSection { get; set; }

        [CheckboxName("cbNReport")]
        [JsonProperty(PropertyName = "Отчет_по_мероприятиям")]
        public bool ShowActionReportSection { get; set; }

        [CheckboxName("cbNMeetings")]
        [JsonProperty(PropertyName = "Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection { get; set; }

        [CheckboxName("cbNOther")]
        [JsonProperty(PropertyName = "Иные_сведения")]
        public bool ShowOtherDataSection { get; set; }

        [CheckboxName("cbNSubsidiary")]
        [JsonProperty(PropertyName = "Субсидиарка")]
        public bool ShowSubsidiarySection { get; set; }
        
        /// <summary>
        /// The mail log flag carries no CheckboxName, unlike every other flag in this class.
        /// </summary>
        [JsonProperty(PropertyName = "Журнал_входящих_исходящих")]
        public bool ShowMailsSection { get; set; }
    }
}
