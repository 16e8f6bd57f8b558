/*
 * Plain data record for a debt's court stage: sent flag, hearing scheduling, court, case number
 * and notes.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    /// <summary>
    /// Dates and times are kept as strings exactly as supplied. The DataMember names are the keys
    /// that a serializer honouring these attributes writes and reads.
    /// </summary>
    public class DebtCourtData
    {
        #region Служебные

        [DataMember(Name = "isSend")]
        public bool IsSend { get; set; }

        [DataMember(Name = "isCourtHearingScheduled")]
        public bool IsCourtHearingScheduled { get; set; }

        [DataMember(Name = "sendDate")]
        public string SendDate { get; set; }

        [DataMember(Name = "courtHearingDate")]
        public string CourtHearingDate { get; set; }

        [DataMember(Name = "courtHearingTime")]
        public string CourtHearingTime { get; set; }

        [DataMember(Name = "courtTitle")]
        public string CourtTitle { get; set; }

        [DataMember(Name = "caseNumber")]
        public string CaseNumber { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
        #endregion
    }
}
