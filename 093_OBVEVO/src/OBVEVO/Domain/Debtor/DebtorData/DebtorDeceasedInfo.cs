using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    /// <summary>
    /// Dates here are plain strings, so no date parsing or format check happens on read.
    /// </summary>
    public class DebtorDeceasedInfo
    {
        /// <summary>
        /// Снят с регистрационного учета.
        /// </summary>
        [JsonProperty("снятСРегистрации")]
        public bool Deregistred { get; set; }

        /// <summary>
        /// Дата смерти.
        /// </summary>
        [JsonProperty("датаСмерти")]
        public string DateOfDeath { get; set; }

        /// <summary>
        /// Серия свидетельства о смерти.
        /// </summary>
        [JsonProperty("серияСвидОСмерти")]
        public string DeceasedInfoSeries { get; set; }

        /// <summary>
        /// Номер свидетельства о смерти.
        /// </summary>
        [JsonProperty("номерСвидОСмерти")]
        public string DeceasedInfoNumber { get; set; }

        /// <summary>
        /// Дата выдачи свидетельства о смерти.
        /// </summary>
        [JsonProperty("датаСвидОСмерти")]
        public string DeceasedInfoGivenDate { get; set; }
    }
}
