/*
 * Holds the section switches of the "other data" block for this variant, serialized by
 * Newtonsoft.Json under the Russian keys in JsonProperty. It has seven flags: six carry a
 * CheckboxAttribute naming a checkbox, and the mail-journal flag has none. Unlike most variants
 * here, it adds expense and subsidiary sections. Each flag starts false and stays false when its
 * key is missing from the JSON.
 */
using App.DataExchange;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Класс для наполнения блока "Иные сведения"(Н)
    /// </summary>
    public class OtherDataN : IOtherData
    {
        /// <summary>
        /// Explicit false matches the bool default, so a freshly built or partly deserialized
        /// object shows no sections.
        /// </summary>
        private bool _showExpenseSection = false;
        private bool _showCurrentClaimsSection = false;
        private bool _showActionReportSection = false;
        private bool _showCompleteMeetingsSection = false;
        private bool _showOtherDataSection = false;
        private bool _showSubsidiarySection = false;
        private bool _showMailsSection = false;

        /// <summary>
        /// The expense key "Расходы_на_процедуру" is shared with OtherDataRD, so both variants
        /// store this switch under the same name.
        /// </summary>
        [CheckboxAttribute("cbNExprense")]
        [JsonProperty("Расходы_на_процедуру")]
        public bool ShowExpenseSection
        {
            get { return _showExpenseSection; }
            set { _showExpenseSection = value; }
        }

        [CheckboxAttribute("cbNCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection
        {
            get { return _showCurrentClaimsSection; }
            set { _showCurrentClaimsSection = value; }
        }

        [CheckboxAttribute("cbNReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ShowActionReportSection
        {
            get { return _showActionReportSection; }
            set { _showActionReportSection = value; }
        }

        [CheckboxAttribute("cbNMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection
        {
            get { return _showCompleteMeetingsSection; }
            set { _showCompleteMeetingsSection = value; }
        }

        [CheckboxAttribute("cbNOther")]
        [JsonProperty("Иные_сведения")]
        public bool ShowOtherDataSection
        {
            get { return _showOtherDataSection; }
            set { _showOtherDataSection = value; }
        }

        /// <summary>
        /// The key "Субсидиарка" appears in no other variant in this document, so only this type
        /// can hold the subsidiary switch.
        /// </summary>
        [CheckboxAttribute("cbNSubsidiary")]
        [JsonProperty("Субсидиарка")]
        public bool ShowSubsidiarySection
        {
            get { return _showSubsidiarySection; }
            set { _showSubsidiarySection = value; }
        }

        /// <summary>
        /// Has no CheckboxAttribute, so attribute-based checkbox matching skips this flag.
        /// </summary>
        [JsonProperty("Журнал_входящих_исходящих")]
        public bool ShowMailsSection
        {
            get { return _showMailsSection; }
            set { _showMailsSection = value; }
        }
    }
}
