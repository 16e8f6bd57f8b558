/*
 * Holds the bankruptcy stage of a debtor record as a plain property bag. Each of the five private
 * backing fields is exposed by a get/set property with a DataMember name, and there is no
 * validation or logic between them. The registry send date is kept as a string, so its format is
 * whatever the caller stores. Nothing ties that date to IsIncludeInRegistrySend being true.
 */
using System.Runtime.Serialization;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebitorBankruptcyData
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _BankruptStatus;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _CaseNumber;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsIncludeInRegistrySend;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _IncludeInRegistrySendDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _Notes;

        [DataMember(Name = "bankruptStatus")]
        public string BankruptStatus
        {
            get => _BankruptStatus;
            set => _BankruptStatus = value;
        }

        [DataMember(Name = "caseNumber")]
        public string CaseNumber
        {
            get => _CaseNumber;
            set => _CaseNumber = value;
        }

        /// <summary>
        /// Defaults to false on a new instance, while every string property starts as null rather
        /// than empty.
        /// </summary>
        [DataMember(Name = "isIncludeInRegistrySend")]
        public bool IsIncludeInRegistrySend
        {
            get => _IsIncludeInRegistrySend;
            set => _IsIncludeInRegistrySend = value;
        }

        [DataMember(Name = "includeInRegistrySendDate")]
        public string IncludeInRegistrySendDate
        {
            get => _IncludeInRegistrySendDate;
            set => _IncludeInRegistrySendDate = value;
        }

        [DataMember(Name = "notes")]
        public string Notes
        {
            get => _Notes;
            set => _Notes = value;
        }
    }
}
