/*
 * Plain data record for a debt's claim letter stage: whether it was sent and answered, the two
 * dates, the approved sum and notes.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    public class DebtPretenzionInfoData
    {
        #region Служебные
        [DataMember(Name = "isSend")]
        public bool IsSend { get; set; }

        [DataMember(Name = "isAnswerReceived")]
        public bool IsAnswerReceived { get; set; }

        [DataMember(Name = "sendDate")]
        public string SendDate { get; set; }

        [DataMember(Name = "answerReceivedDate")]
        public string AnswerReceivedDate { get; set; }

        /// <summary>
        /// The approved sum and both dates stay strings, unparsed by this class.
        /// </summary>
        [DataMember(Name = "approvedSumm")]
        public string ApprovedSumm { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
        #endregion
    }
}
