/*
 * Holds one stage of a debtor record: a sent flag, an answer-received flag, their two dates, an
 * approved amount and notes. Each property only reads or writes its backing field, so flags and
 * dates are set independently. Nothing checks that AnswerReceivedDate is filled only when
 * IsAnswerReceived is true, or SendDate only when IsSend is.
 */
using System.Runtime.Serialization;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebitorPretenzionData
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsSend;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsAnswerReceived;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _SendDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _AnswerReceivedDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _ApprovedSumm;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _Notes;

        [DataMember(Name = "isSend")]
        public bool IsSend
        {
            get => _IsSend;
            set => _IsSend = value;
        }

        [DataMember(Name = "isAnswerReceived")]
        public bool IsAnswerReceived
        {
            get => _IsAnswerReceived;
            set => _IsAnswerReceived = value;
        }

        [DataMember(Name = "sendDate")]
        public string SendDate
        {
            get => _SendDate;
            set => _SendDate = value;
        }

        [DataMember(Name = "answerReceivedDate")]
        public string AnswerReceivedDate
        {
            get => _AnswerReceivedDate;
            set => _AnswerReceivedDate = value;
        }

        /// <summary>
        /// The amount is text, not a number, so no rounding or parsing happens here. A caller that
        /// totals it must parse it itself and handle null or malformed values.
        /// </summary>
        [DataMember(Name = "approvedSumm")]
        public string ApprovedSumm
        {
            get => _ApprovedSumm;
            set => _ApprovedSumm = value;
        }

        [DataMember(Name = "notes")]
        public string Notes
        {
            get => _Notes;
            set => _Notes = value;
        }
    }
}
