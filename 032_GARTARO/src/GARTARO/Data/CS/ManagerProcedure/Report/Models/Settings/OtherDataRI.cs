/*
 * Holds seven section switches for this variant's "other data" block, serialized by
 * Newtonsoft.Json under the Russian keys in JsonProperty. Besides the common sections, it covers
 * living-wage payments and exclusions. All flags start false, and a key absent from the JSON
 * leaves its flag false. Six flags carry a CheckboxAttribute with a cbRI checkbox name; the
 * mail-journal flag has none.
 */
using App.DataExchange;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Класс для наполнения блока "Иные сведения"(РИ)
    /// </summary>
    public class OtherDataRI : IOtherData
    {
        /// <summary>
        /// Explicit false matches the bool default, so every section starts hidden.
        /// </summary>
        private bool _showCurrentClaimsSection = false;
        private bool _showActionReportSection = false;
        private bool _showCompleteMeetingsSection = false;
        private bool _showOtherDataSection = false;
        private bool _showLivingWageSection = false;
        private bool _showExcludedFromKMSection = false;
        private bool _showMailsSection = false;

        [CheckboxAttribute("cbRICurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection
        {
            get { return _showCurrentClaimsSection; }
            set { _showCurrentClaimsSection = value; }
        }

        [CheckboxAttribute("cbRIReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ShowActionReportSection
        {
            get { return _showActionReportSection; }
            set { _showActionReportSection = value; }
        }

        [CheckboxAttribute("cbRIMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection
        {
            get { return _showCompleteMeetingsSection; }
            set { _showCompleteMeetingsSection = value; }
        }

        [CheckboxAttribute("cbRIOther")]
        [JsonProperty("Иные_сведения")]
        public bool ShowOtherDataSection
        {
            get { return _showOtherDataSection; }
            set { _showOtherDataSection = value; }
        }

        /// <summary>
        /// The key "Выплаты_прожиточного_минимума" is found only here and in OtherDataUD.
        /// </summary>
        [CheckboxAttribute("cbRILivingWage")]
        [JsonProperty("Выплаты_прожиточного_минимума")]
        public bool ShowLivingWageSection
        {
            get { return _showLivingWageSection; }
            set { _showLivingWageSection = value; }
        }

        [CheckboxAttribute("cbRIExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ShowExcludedFromKMSection
        {
            get { return _showExcludedFromKMSection; }
            set { _showExcludedFromKMSection = value; }
        }

        /// <summary>
        /// This flag has no CheckboxAttribute, so only its JSON key identifies it.
        /// </summary>
        [JsonProperty("Журнал_входящих_исходящих")]
        public bool ShowMailsSection
        {
            get { return _showMailsSection; }
            set { _showMailsSection = value; }
        }
    }
}
