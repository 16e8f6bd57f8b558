using Newtonsoft.Json;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    /// <summary>
    /// Eleven section switches with the same JSON keys and layout as the RI settings class,
    /// differing only in checkbox names. The prefixed Показывать_раздел_ flags and the mail log
    /// flag are not bound to checkboxes, and any flag left out of the JSON stays false.
    /// </summary>
    public class OtherDataUD : IOtherData
    {
        [JsonProperty(PropertyName = "Показывать_раздел_срок_процедуры")]
        public bool ShowProcedureDuration { get; set; }

        [JsonProperty(PropertyName = "Показывать_раздел_семейный_статус_должника")]
        public bool ShowMaritalStatusDebtor { get; set; }

        [JsonProperty(PropertyName = "Показывать_раздел_банковские_карты_должника")]
        public bool ShowDebtorBankCards { get; set; }

        [JsonProperty(PropertyName = "Показывать_раздел_поступления_на_основной_счет")]
        public bool ShowReceiptsToMainAccount { get; set; }

        [JsonProperty(PropertyName = "Показывать_раздел_поступления_наличных_средств")]
        public bool ShowCashReceipts { get; set; }

        /// <summary>
        /// Living wage payments are the first flag in this class tied to a checkbox.
        /// </summary>
        [CheckboxName("cbUDLivingWage")]
        [JsonProperty(PropertyName = "Выплаты_прожиточного_минимума")]
        public bool ShowLivingWageSection { get; set; }

        [JsonProperty(PropertyName = "Показывать_раздел_расходы_на_процедуру")]
        public bool ShowCostsOfProcedure { get; set; }

        [CheckboxName("cbUDReport")]
        [JsonProperty(PropertyName = "Отчет_по_мероприятиям")]
        public bool ShowActionReportSection { get; set; }

        [CheckboxName("cbUDMeetings")]
        [JsonProperty(PropertyName = "Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection { get; set; }

        [JsonProperty(PropertyName = "Журнал_входящих_исходящих")]
        public bool ShowMailsSection { get; set; }

        /// <summary>
        /// Because reading matches by key, placing this flag after the mail log flag changes only
        /// the order in written JSON.
        /// </summary>
        [CheckboxName("cbUDOther")]
        [JsonProperty(PropertyName = "Иные_сведения")]
        public bool ShowOtherDataSection { get; set; }
    }
}
