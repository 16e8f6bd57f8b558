/*
 * Holds six section switches for this variant's "other data" block, serialized by Newtonsoft.Json
 * under the Russian keys in JsonProperty. Alongside the common current-claims, action-report,
 * meetings, other-data and mail flags, it adds the expense section. Each flag starts false and
 * stays false when its key is absent from the JSON. Every flag except the mail journal carries a
 * CheckboxAttribute with a checkbox name.
 */
using App.DataExchange;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Класс для наполнения блока "Иные сведения"(РД)
    /// </summary>
    public class OtherDataRD : IOtherData
    {
        /// <summary>
        /// The explicit false equals the default value for bool.
        /// </summary>
        private bool _showCurrentClaimsSection = false;
        private bool _showExpenseSection = false;
        private bool _showActionReportSection = false;
        private bool _showCompleteMeetingsSection = false;
        private bool _showOtherDataSection = false;
        private bool _showMailsSection = false;

        [CheckboxAttribute("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection
        {
            get { return _showCurrentClaimsSection; }
            set { _showCurrentClaimsSection = value; }
        }

        /// <summary>
        /// Uses the same JSON key as the expense flag in OtherDataN.
        /// </summary>
        [CheckboxAttribute("cbRDExpense")]
        [JsonProperty("Расходы_на_процедуру")]
        public bool ShowExpenseSection
        {
            get { return _showExpenseSection; }
            set { _showExpenseSection = value; }
        }

        [CheckboxAttribute("cbRDReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ShowActionReportSection
        {
            get { return _showActionReportSection; }
            set { _showActionReportSection = value; }
        }

        [CheckboxAttribute("cbRDMeetins")]
        [JsonProperty("Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection
        {
            get { return _showCompleteMeetingsSection; }
            set { _showCompleteMeetingsSection = value; }
        }

        [CheckboxAttribute("cbRDOther")]
        [JsonProperty("Иные_сведения")]
        public bool ShowOtherDataSection
        {
            get { return _showOtherDataSection; }
            set { _showOtherDataSection = value; }
        }

        /// <summary>
        /// Without a CheckboxAttribute, this flag is seen only through its JSON key.
        /// </summary>
        [JsonProperty("Журнал_входящих_исходящих")]
        public bool ShowMailsSection
        {
            get { return _showMailsSection; }
            set { _showMailsSection = value; }
        }
    }
}
