/*
 * Records the court stage of a debt: a sent flag, a hearing-scheduled flag, the send date, hearing
 * date and time, court name, case number and notes. Every property is a direct pass-through to its
 * backing field, so there is no coupling between members. IsCourtHearingScheduled can be false
 * while the hearing fields still hold text, and setting a flag clears nothing.
 */
using System.Runtime.Serialization;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebtCourtData
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsSend;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsCourtHearingScheduled;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _SendDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _CourtHearingDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _CourtHearingTime;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _CourtTitle;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _CaseNumber;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _Notes;

        [DataMember(Name = "isSend")]
        public bool IsSend
        {
            get => _IsSend;
            set => _IsSend = value;
        }

        [DataMember(Name = "isCourtHearingScheduled")]
        public bool IsCourtHearingScheduled
        {
            get => _IsCourtHearingScheduled;
            set => _IsCourtHearingScheduled = value;
        }

        [DataMember(Name = "sendDate")]
        public string SendDate
        {
            get => _SendDate;
            set => _SendDate = value;
        }

        /// <summary>
        /// Date and time are held in two separate strings and never combined here. A consumer that
        /// needs a single moment must join and parse them itself, and either one may be null on its
        /// own.
        /// </summary>
        [DataMember(Name = "courtHearingDate")]
        public string CourtHearingDate
        {
            get => _CourtHearingDate;
            set => _CourtHearingDate = value;
        }

        [DataMember(Name = "courtHearingTime")]
        public string CourtHearingTime
        {
            get => _CourtHearingTime;
            set => _CourtHearingTime = value;
        }

        [DataMember(Name = "courtTitle")]
        public string CourtTitle
        {
            get => _CourtTitle;
            set => _CourtTitle = value;
        }

        /// <summary>
        /// Independent of DebitorBankruptcyData.CaseNumber: the two classes use the same DataMember
        /// name but store separate values.
        /// </summary>
        [DataMember(Name = "caseNumber")]
        public string CaseNumber
        {
            get => _CaseNumber;
            set => _CaseNumber = value;
        }

        [DataMember(Name = "notes")]
        public string Notes
        {
            get => _Notes;
            set => _Notes = value;
        }
    }
}
