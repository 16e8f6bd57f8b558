/*
 * Section switches for another report kind, read from JSON under Russian keys. Missing keys leave
 * flags false.
 */
using Newtonsoft.Json;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    public class OtherDataRD : IOtherData
    {
        /// <summary>
        /// The marital status flag has no CheckboxName; only the section flags after it are tied to
        /// checkboxes.
        /// </summary>
        [JsonProperty(PropertyName = "Показывать_раздел_семейный_статус_должника")]
        public bool ShowMaritalStatusDebtor { get; set; }

        [CheckboxName("cbRDExpense")]
        [JsonProperty(PropertyName = "Расходы_на_процедуру")]
        public bool ShowExpenseSection { get; set; }

        [CheckboxName("cbRDReport")]
        [JsonProperty(PropertyName = "Отчет_по_мероприятиям")]
        public bool ShowActionReportSection { get; set; }

        [CheckboxName("cbRDMeetins")]
        [JsonProperty(PropertyName = "Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection { get; set; }

        [CheckboxName("cbRDOther")]
        [JsonProperty(PropertyName = "Иные_сведения")]
        public bool ShowOtherDataSection { get; set; }

        [JsonProperty(PropertyName = "Журнал_входящих_исходящих")]
        public bool ShowMailsSection { get; set; }
    }
}
