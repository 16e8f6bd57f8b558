using Newtonsoft.Json;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    /// <summary>
    /// Eleven section switches for another report kind. The six flags keyed with the
    /// Показывать_раздел_ prefix and the mail log flag carry only a JSON key. The living wage,
    /// action report, meetings and other-data flags also name a checkbox. Flags missing from the
    /// JSON stay false.
    /// </summary>
    public class OtherDataRI : IOtherData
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
        [CheckboxName("cbRILivingWage")]
        [JsonProperty(PropertyName = "Выплаты_прожиточного_минимума")]
        public bool ShowLivingWageSection { get; set; }

        [JsonProperty(PropertyName = "Показывать_раздел_расходы_на_процедуру")]
        public bool ShowCostsOfProcedure { get; set; }

        [CheckboxName("cbRIReport")]
        [JsonProperty(PropertyName = "Отчет_по_мероприятиям")]
        public bool ShowActionReportSection { get; set; }

        [CheckboxName("cbRIMeetings")]
        [JsonProperty(PropertyName = "Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection { get; set; }

        [JsonProperty(PropertyName = "Журнал_входящих_исходящих")]
        public bool ShowMailsSection { get; set; }

        /// <summary>
        /// The other-data flag follows the mail log flag. Reading matches by key, so moving it
        /// changes only the property order in written JSON.
        /// </summary>
        [CheckboxName("cbRIOther")]
        [JsonProperty(PropertyName = "Иные_сведения")]
        public bool ShowOtherDataSection { get; set; }
    }
}
