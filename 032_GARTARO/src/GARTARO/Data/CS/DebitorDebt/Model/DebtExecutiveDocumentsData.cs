/*
 * Tracks the enforcement stage of a debt in three groups. The first covers receipt of the
 * executive list, with its series, number, date and sum. The second covers the start of
 * enforcement proceedings, with their date, number and bailiff. The third covers completion, with
 * a date and an end reason. Each group has one bool flag and the rest are strings. Every property
 * only stores what it is given, so nothing enforces that completion data follows initiation, or
 * that a group's details are filled only when its flag is true.
 */
using System.Runtime.Serialization;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebtExecutiveDocumentsData
    {
        /// <summary>
        /// Each private field is hidden from the debugger's variable windows, so inspect the public
        /// properties instead when debugging.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsExecutiveListReceived;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _DocSeries;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _DocNumber;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _DocDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _ExecutiveListSum;

        /// <summary>
        /// Flag for the second group; the three strings after it belong to that group. They are not
        /// cleared when this flag is set back to false.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsEnforcementProceedingsInitiated;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _DateOfInitiationOfEnforcementProceedings;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _NumberOfEnforcementProceedings;

        /// <summary>
        /// Plain free text; nothing in this class links it to any other record.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _NameOfTheBailiff;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsEnforcementProceedingsCompleted;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _DateOfCompletionOfTheEnforcementProceedings;

        /// <summary>
        /// Like the completion date, this is stored regardless of
        /// IsEnforcementProceedingsCompleted.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _EndReason;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _Notes;

        [DataMember(Name = "isExecutiveListReceived")]
        public bool IsExecutiveListReceived
        {
            get => _IsExecutiveListReceived;
            set => _IsExecutiveListReceived = value;
        }

        [DataMember(Name = "docSeries")]
        public string DocSeries
        {
            get => _DocSeries;
            set => _DocSeries = value;
        }

        [DataMember(Name = "docNumber")]
        public string DocNumber
        {
            get => _DocNumber;
            set => _DocNumber = value;
        }

        [DataMember(Name = "docDate")]
        public string DocDate
        {
            get => _DocDate;
            set => _DocDate = value;
        }

        /// <summary>
        /// Held as text, so no numeric range or currency rule is applied; parsing is left to
        /// whoever reads it.
        /// </summary>
        [DataMember(Name = "executiveListSum")]
        public string ExecutiveListSum
        {
            get => _ExecutiveListSum;
            set => _ExecutiveListSum = value;
        }

        [DataMember(Name = "isEnforcementProceedingsInitiated")]
        public bool IsEnforcementProceedingsInitiated
        {
            get => _IsEnforcementProceedingsInitiated;
            set => _IsEnforcementProceedingsInitiated = value;
        }

        [DataMember(Name = "dateOfInitiationOfEnforcementProceedings")]
        public string DateOfInitiationOfEnforcementProceedings
        {
            get => _DateOfInitiationOfEnforcementProceedings;
            set => _DateOfInitiationOfEnforcementProceedings = value;
        }

        [DataMember(Name = "numberOfEnforcementProceedings")]
        public string NumberOfEnforcementProceedings
        {
            get => _NumberOfEnforcementProceedings;
            set => _NumberOfEnforcementProceedings = value;
        }

        [DataMember(Name = "nameOfTheBailiff")]
        public string NameOfTheBailiff
        {
            get => _NameOfTheBailiff;
            set => _NameOfTheBailiff = value;
        }

        [DataMember(Name = "isEnforcementProceedingsCompleted")]
        public bool IsEnforcementProceedingsCompleted
        {
            get => _IsEnforcementProceedingsCompleted;
            set => _IsEnforcementProceedingsCompleted = value;
        }

        /// <summary>
        /// This DataMember name starts with a capital letter, unlike the camelCase names of every
        /// other member in these model classes. Anything that matches on these names must use this
        /// exact casing.
        /// </summary>
        [DataMember(Name = "DateOfCompletionOfTheEnforcementProceedings")]
        public string DateOfCompletionOfTheEnforcementProceedings
        {
            get => _DateOfCompletionOfTheEnforcementProceedings;
            set => _DateOfCompletionOfTheEnforcementProceedings = value;
        }

        [DataMember(Name = "endReason")]
        public string EndReason
        {
            get => _EndReason;
            set => _EndReason = value;
        }

        [DataMember(Name = "notes")]
        public string Notes
        {
            get => _Notes;
            set => _Notes = value;
        }
    }
}
