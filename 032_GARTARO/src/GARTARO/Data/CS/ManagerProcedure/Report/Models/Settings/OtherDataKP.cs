/*
 * Holds the on/off switches for the sections of the "other data" block in one procedure variant,
 * serialized by Newtonsoft.Json under the Russian key names given in JsonProperty. Every flag
 * starts false, and a key missing from the JSON leaves its flag false. Five flags also carry a
 * CheckboxAttribute naming a checkbox. The mail-journal flag carries none, so code that pairs
 * flags with checkboxes through that attribute will not find it.
 */
using App.DataExchange;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Класс для наполнения блока "Иные сведения"(КП)
    /// </summary>
    public class OtherDataKP: IOtherData
    {
        /// <summary>
        /// The explicit false equals the bool default; it only shows that every section starts
        /// hidden.
        /// </summary>
        private bool _showCurrentClaimsSection = false;
        private bool _showExcludedFromKMSection = false;
        private bool _showActionReportSection = false;
        private bool _showCompleteMeetingsSection = false;
        private bool _showOtherDataSection = false;
        private bool _showMailsSection = false;

        /// <summary>
        /// Saved settings store the JSON key, not the property name. Renaming the property leaves
        /// stored data readable, but changing the key string makes old data load as false.
        /// </summary>
        [CheckboxAttribute("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection
        {
            get { return _showCurrentClaimsSection; }
            set { _showCurrentClaimsSection = value; }
        }

        [CheckboxAttribute("cbKPExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ShowExcludedFromKMSection
        {
            get { return _showExcludedFromKMSection; }
            set { _showExcludedFromKMSection = value; }
        }

        [CheckboxAttribute("cbKPReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ShowActionReportSection
        {
            get { return _showActionReportSection; }
            set { _showActionReportSection = value; }
        }

        [CheckboxAttribute("cbKPMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection
        {
            get { return _showCompleteMeetingsSection; }
            set { _showCompleteMeetingsSection = value; }
        }

        [CheckboxAttribute("cbKPOther")]
        [JsonProperty("Иные_сведения")]
        public bool ShowOtherDataSection
        {
            get { return _showOtherDataSection; }
            set { _showOtherDataSection = value; }
        }

        [JsonProperty("Журнал_входящих_исходящих")]
        public bool ShowMailsSection
        {
            get { return _showMailsSection; }
            set { _showMailsSection = value; }
        }
    }
}
