/*
 * Holds the court stage of a debt: whether it was sent, whether a hearing is scheduled, the dates,
 * court title, case number and notes, each under a camelCase data member name.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    public class DebtCourtData
    {
        [DataMember(Name = "isSend")]
        public bool IsSend { get; set; }

        [DataMember(Name = "isCourtHearingScheduled")]
        public bool IsCourtHearingScheduled { get; set; }

        [DataMember(Name = "sendDate")]
        public string SendDate { get; set; }

        /// <summary>
        /// Hearing date and time are separate strings, and nothing here joins or validates them.
        /// </summary>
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

    }
}
