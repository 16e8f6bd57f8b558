namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingBankruptMessage", Namespace="")]
    public class MeetingBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> LearnDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string LearnPlaceField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string MeetingNoteField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string MeetingPlaceField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> RegistrationDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string RegistrationPlaceField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> LearnDate {
            get {
                return this.LearnDateField;
            }
            set {
                if ((this.LearnDateField.Equals(value) != true)) {
                    this.LearnDateField = value;
                    this.RaisePropertyChanged("LearnDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LearnPlace {
            get {
                return this.LearnPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.LearnPlaceField, value) != true)) {
                    this.LearnPlaceField = value;
                    this.RaisePropertyChanged("LearnPlace");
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
        public string MeetingNote {
            get {
                return this.MeetingNoteField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingNoteField, value) != true)) {
                    this.MeetingNoteField = value;
                    this.RaisePropertyChanged("MeetingNote");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string MeetingPlace {
            get {
                return this.MeetingPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingPlaceField, value) != true)) {
                    this.MeetingPlaceField = value;
                    this.RaisePropertyChanged("MeetingPlace");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> RegistrationDate {
            get {
                return this.RegistrationDateField;
            }
            set {
                if ((this.RegistrationDateField.Equals(value) != true)) {
                    this.RegistrationDateField = value;
                    this.RaisePropertyChanged("RegistrationDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RegistrationPlace {
            get {
                return this.RegistrationPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.RegistrationPlaceField, value) != true)) {
                    this.RegistrationPlaceField = value;
                    this.RaisePropertyChanged("RegistrationPlace");
                }
            }
        }
    }
}
