/*
 * Holds claim-letter data for a debt: whether it was sent and answered, both dates, the approved
 * sum and notes, each with a camelCase data member name.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    public class DebtPretenzionInfoData
    {
        [DataMember(Name = "isSend")]
        public bool IsSend { get; set; }

        [DataMember(Name = "isAnswerReceived")]
        public bool IsAnswerReceived { get; set; }

        [DataMember(Name = "sendDate")]
        public string SendDate { get; set; }

        [DataMember(Name = "answerReceivedDate")]
        public string AnswerReceivedDate { get; set; }

        /// <summary>
        /// The approved sum is kept as text, not a number.
        /// </summary>
        [DataMember(Name = "approvedSumm")]
        public string ApprovedSumm { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
    }
}
