namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AdministrationBankruptMessage", Namespace="")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AppointAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TerminationAdministrationBankruptMessage))]
    public class AdministrationBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> DecisionDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string DecisionNameField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string DecisionNumberField;
        
        [System.Runtime.Serialization.OptionalField()]
        private OBVEVO.CaseBook.CaseBook.AdministrationMessageContentDirector DirectorField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DecisionDate {
            get {
                return this.DecisionDateField;
            }
            set {
                if ((this.DecisionDateField.Equals(value) != true)) {
                    this.DecisionDateField = value;
                    this.RaisePropertyChanged("DecisionDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DecisionName {
            get {
                return this.DecisionNameField;
            }
            set {
                if ((object.ReferenceEquals(this.DecisionNameField, value) != true)) {
                    this.DecisionNameField = value;
                    this.RaisePropertyChanged("DecisionName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DecisionNumber {
            get {
                return this.DecisionNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.DecisionNumberField, value) != true)) {
                    this.DecisionNumberField = value;
                    this.RaisePropertyChanged("DecisionNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.AdministrationMessageContentDirector Director {
            get {
                return this.DirectorField;
            }
            set {
                if ((object.ReferenceEquals(this.DirectorField, value) != true)) {
                    this.DirectorField = value;
                    this.RaisePropertyChanged("Director");
                }
            }
        }
    }
}
