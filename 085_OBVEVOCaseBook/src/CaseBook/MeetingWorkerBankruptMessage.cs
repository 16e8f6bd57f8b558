namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingWorkerBankruptMessage", Namespace="")]
    public class MeetingWorkerBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> BallotsReceptionEndDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string BallotsSendPostAddressField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string MeetingFormField;

        [System.Runtime.Serialization.OptionalField()]
        private string MeetingSiteField;

        [System.Runtime.Serialization.OptionalField()]
        private string NoticeField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> BallotsReceptionEndDate {
            get {
                return this.BallotsReceptionEndDateField;
            }
            set {
                if ((this.BallotsReceptionEndDateField.Equals(value) != true)) {
                    this.BallotsReceptionEndDateField = value;
                    this.RaisePropertyChanged("BallotsReceptionEndDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string BallotsSendPostAddress {
            get {
                return this.BallotsSendPostAddressField;
            }
            set {
                if ((object.ReferenceEquals(this.BallotsSendPostAddressField, value) != true)) {
                    this.BallotsSendPostAddressField = value;
                    this.RaisePropertyChanged("BallotsSendPostAddress");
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
        public string MeetingForm {
            get {
                return this.MeetingFormField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingFormField, value) != true)) {
                    this.MeetingFormField = value;
                    this.RaisePropertyChanged("MeetingForm");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string MeetingSite {
            get {
                return this.MeetingSiteField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingSiteField, value) != true)) {
                    this.MeetingSiteField = value;
                    this.RaisePropertyChanged("MeetingSite");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Notice {
            get {
                return this.NoticeField;
            }
            set {
                if ((object.ReferenceEquals(this.NoticeField, value) != true)) {
                    this.NoticeField = value;
                    this.RaisePropertyChanged("Notice");
                }
            }
        }
    }
}
