/*
 * Holds six section switches for this variant's "other data" block, stored under the Russian JSON
 * keys in JsonProperty. Its flag set and keys match OtherDataKP; they differ in the checkbox
 * names, which use the cbOD prefix, and in the type name, which OtherDataSerialization writes to
 * tell them apart. All flags start false and stay false when their key is missing. Only the
 * mail-journal flag lacks a CheckboxAttribute.
 */
using App.DataExchange;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Класс для наполнения блока "Иные сведения"(ОД)
    /// </summary>
    public class OtherDataOD : IOtherData
    {
        /// <summary>
        /// Initialising to false is the same as the default; it marks every section as hidden until
        /// set.
        /// </summary>
        private bool _showCurrentClaimsSection = false;
        private bool _showExcludedFromKMSection = false;
        private bool _showActionReportSection = false;
        private bool _showCompleteMeetingsSection = false;
        private bool _showOtherDataSection = false;
        private bool _showMailsSection = false;

        [CheckboxAttribute("cbODCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection
        {
            get { return _showCurrentClaimsSection; }
            set { _showCurrentClaimsSection = value; }
        }

        /// <summary>
        /// The "Исключения_из_км" key is also used by the KP, RI and UD variants.
        /// </summary>
        [CheckboxAttribute("cbODExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ShowExcludedFromKMSection
        {
            get { return _showExcludedFromKMSection; }
            set { _showExcludedFromKMSection = value; }
        }

        [CheckboxAttribute("cbODReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ShowActionReportSection
        {
            get { return _showActionReportSection; }
            set { _showActionReportSection = value; }
        }

        [CheckboxAttribute("cbODMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection
        {
            get { return _showCompleteMeetingsSection; }
            set { _showCompleteMeetingsSection = value; }
        }

        [CheckboxAttribute("cbODOther")]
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
