/*
 * Holds the enforcement path of a debt, from receiving the writ through opening and closing
 * enforcement proceedings, with a boolean flag for each stage and strings for its dates, numbers
 * and sum.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    public class DebtExecutiveDocumentsData
    {
        [DataMember(Name = "isExecutiveListReceived")]
        public bool IsExecutiveListReceived { get; set; }

        [DataMember(Name = "docSeries")]
        public string DocSeries { get; set; }

        [DataMember(Name = "docNumber")]
        public string DocNumber { get; set; }

        [DataMember(Name = "docDate")]
        public string DocDate { get; set; }

        /// <summary>
        /// The sum is a string, so any arithmetic on it needs parsing first.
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

        /// <summary>
        /// Nothing here requires IsEnforcementProceedingsInitiated to be set before this flag.
        /// </summary>
        [DataMember(Name = "isEnforcementProceedingsCompleted")]
        public bool IsEnforcementProceedingsCompleted { get; set; }

        /// <summary>
        /// This member name keeps its leading capital, unlike the other keys, so serialized data
        /// must use it exactly as written.
        /// </summary>
        [DataMember(Name = "DateOfCompletionOfTheEnforcementProceedings")]
        public string DateOfCompletionOfTheEnforcementProceedings { get; set; }

        [DataMember(Name = "endReason")]
        public string EndReason { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
    }
}
