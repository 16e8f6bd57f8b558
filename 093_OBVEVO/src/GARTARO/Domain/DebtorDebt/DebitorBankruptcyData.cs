/*
 * Holds a debtor's bankruptcy details as plain settable properties, each given a camelCase data
 * member name; the registry send date is a string, so its format is never checked here.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    public class DebitorBankruptcyData
    {
        [DataMember(Name = "bankruptStatus")]
        public string BankruptStatus { get; set; }

        [DataMember(Name = "caseNumber")]
        public string CaseNumber { get; set; }

        [DataMember(Name = "isIncludeInRegistrySend")]
        public bool IsIncludeInRegistrySend { get; set; }

        [DataMember(Name = "includeInRegistrySendDate")]
        public string IncludeInRegistrySendDate { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        /// <summary>
        /// Controls only whether notes are shown; the Notes text is kept either way.
        /// </summary>
        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
    }
}
