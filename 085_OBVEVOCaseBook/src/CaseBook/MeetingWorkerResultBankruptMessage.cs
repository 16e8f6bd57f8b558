namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingWorkerResultBankruptMessage", Namespace="")]
    public class MeetingWorkerResultBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private bool IsLeadByArbitrManagerField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> MeetingNoticeDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<decimal> RequirementSummField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> WorkersCountField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsLeadByArbitrManager {
            get {
                return this.IsLeadByArbitrManagerField;
            }
            set {
                if ((this.IsLeadByArbitrManagerField.Equals(value) != true)) {
                    this.IsLeadByArbitrManagerField = value;
                    this.RaisePropertyChanged("IsLeadByArbitrManager");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> MeetingDate {
            get {
                return this.MeetingDateField;
            }
            set {
                if ((this.MeetingDateField.Equals(value) != true)) {
                    this.MeetingDateField = value;
                    this.RaisePropertyChanged("MeetingDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> MeetingNoticeDate {
            get {
                return this.MeetingNoticeDateField;
            }
            set {
                if ((this.MeetingNoticeDateField.Equals(value) != true)) {
                    this.MeetingNoticeDateField = value;
                    this.RaisePropertyChanged("MeetingNoticeDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> RequirementSumm {
            get {
                return this.RequirementSummField;
            }
            set {
                if ((this.RequirementSummField.Equals(value) != true)) {
                    this.RequirementSummField = value;
                    this.RaisePropertyChanged("RequirementSumm");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> WorkersCount {
            get {
                return this.WorkersCountField;
            }
            set {
                if ((this.WorkersCountField.Equals(value) != true)) {
                    this.WorkersCountField = value;
                    this.RaisePropertyChanged("WorkersCount");
                }
            }
        }
    }
}
