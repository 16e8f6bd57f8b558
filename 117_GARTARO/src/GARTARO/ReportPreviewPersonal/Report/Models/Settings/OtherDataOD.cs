/*
 * Section switches for another report kind. Keys are shared with the sibling settings classes
 * where the sections match, and the exclusions flag has its own key. Absent keys leave flags
 * false.
 */
using Newtonsoft.Json;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    public class OtherDataOD : IOtherData
    {
        [CheckboxName("cbODCurrent")]
        [JsonProperty(PropertyName = "Текущие_требования")]
        public bool ShowCurrentClaimsSection { get; set; }

        [CheckboxName("cbODExcludedFromKM")]
        [JsonProperty(PropertyName = "Исключения_из_км")]
        public bool ShowExcludedFromKMSection { get; set; }

        [CheckboxName("cbODReport")]
        [JsonProperty(PropertyName = "Отчет_по_мероприятиям")]
        public bool ShowActionReportSection { get; set; }

        [CheckboxName("cbODMeetings")]
        [JsonProperty(PropertyName = "Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection { get; set; }

        [CheckboxName("cbODOther")]
        [JsonProperty(PropertyName = "Иные_сведения")]
        public bool ShowOtherDataSection { get; set; }

        /// <summary>
        /// As in the sibling classes, the mail log flag has only a JSON key and no checkbox
        /// binding.
        /// </summary>
        [JsonProperty(PropertyName = "Журнал_входящих_исходящих")]
        public bool ShowMailsSection { get; set; }
    }
}
