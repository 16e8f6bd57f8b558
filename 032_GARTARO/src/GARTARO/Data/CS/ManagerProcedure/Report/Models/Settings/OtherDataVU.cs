/*
 * Holds the four section switches for this variant's "other data" block, stored under the Russian
 * JSON keys in JsonProperty. It has no mail-journal flag, so a "Журнал_входящих_исходящих" key in
 * the JSON matches nothing here and is ignored under Newtonsoft's default handling of unknown
 * members. All four flags carry a CheckboxAttribute and start false.
 */
using App.DataExchange;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Класс для наполнения блока "Иные сведения"(ВУ)
    /// </summary>
    public class OtherDataVU : IOtherData
    {
        /// <summary>
        /// The explicit false equals the bool default.
        /// </summary>
        private bool _showCurrentClaimsSection = false;
        private bool _showActionReportSection = false;
        private bool _showCompleteMeetingsSection = false;
        private bool _showOtherDataSection = false;

        [CheckboxAttribute("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection
        {
            get { return _showCurrentClaimsSection; }
            set { _showCurrentClaimsSection = value; }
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
    }
}
