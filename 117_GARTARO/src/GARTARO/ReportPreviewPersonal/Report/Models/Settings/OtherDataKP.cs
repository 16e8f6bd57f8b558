/*
 * Boolean switches for report sections, read and written with Newtonsoft.Json under the Russian
 * names given in JsonProperty. Five of the six also carry a CheckboxName attribute naming a
 * checkbox. CheckboxNameAttribute only stores the name passed to its constructor, for code that
 * reads the attribute by reflection.
 */
using Newtonsoft.Json;
using System;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    public class OtherDataKP : IOtherData
    {
        [CheckboxName("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool ShowCurrentClaimsSection { get; set; }

        [CheckboxName("cbKPExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ShowExcludedFromKMSection { get; set; }

        [CheckboxName("cbKPReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ShowActionReportSection { get; set; }

        [CheckboxName("cbKPMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool ShowCompleteMeetingsSection { get; set; }

        [CheckboxName("cbKPOther")]
        [JsonProperty("Иные_сведения")]
        public bool ShowOtherDataSection { get; set; }

        /// <summary>
        /// This is the only flag without a CheckboxName attribute, so it has no checkbox name to be
        /// looked up by.
        /// </summary>
        [JsonProperty("Журнал_входящих_исходящих")]
        public bool ShowMailsSection { get; set; }
    }
}

namespace App.Summaries
{
    internal class CheckboxNameAttribute : Attribute
    {
        public string CheckboxName { get; set; }

        public CheckboxNameAttribute(string cbName)
        {
            CheckboxName = cbName;
        }
    }
}
