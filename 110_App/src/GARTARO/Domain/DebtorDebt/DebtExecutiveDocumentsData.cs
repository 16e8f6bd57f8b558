/*
 * Plain data record for the enforcement stage of a debt. It holds whether an executive list was
 * received, with its series, number, date and sum. It then holds the start, number, bailiff name,
 * completion and end reason of enforcement proceedings, plus notes.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    /// <summary>
    /// No property checks another, so a completion date can be set while the completed flag is
    /// false; callers keep the flags and their dates consistent.
    /// </summary>
    public class DebtExecutiveDocumentsData
    {
        #region Служебные
        [DataMember(Name = "isExecutiveListReceived")]
        public bool IsExecutiveListReceived { get; set; }

        [DataMember(Name = "docSeries")]
        public string DocSeries { get; set; }

        [DataMember(Name = "docNumber")]
        public string DocNumber { get; set; }

        [DataMember(Name = "docDate")]
        public string DocDate { get; set; }

        /// <summary>
        /// The sum is a string, so nothing in this class parses or validates it.
        /// </summary>
        [DataMember(Name = "executiveListSum")]
        public string ExecutiveListSum { get; set; }

        [DataMember(Name = "isEnforcementProceedingsInitiated")]
        public bool IsEnforcementProceedingsInitiated { get; set; }

        [DataMember(Name = "dateOfInitiationOfEnforcementProceedings")]
        public string DateOfInitiationOfEnforcementProceedings { get; set; }

        [DataMember(Name = "numberOfEnforcementProceedings")]
        public string NumberOfEnforcementProceedings { get; set; }

        [DataMember(Name = "nameOfTheBailiff")]
        public string NameOfTheBailiff { get; set; }

        [DataMember(Name = "isEnforcementProceedingsCompleted")]
        public bool IsEnforcementProceedingsCompleted { get; set; }

        [DataMember(Name = "DateOfCompletionOfTheEnforcementProceedings")]
        public string DateOfCompletionOfTheEnforcementProceedings { get; set; }

        [DataMember(Name = "endReason")]
        public string EndReason { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
        #endregion
    }
}
