namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActReviewPersonDamagesBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActReviewPersonDamagesBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> ActPersonDamagesMessageIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PersonForResponsibility[] AnotherPersonsForResponsibilityField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankruptSupervisoryPerson[] BankruptSupervisoryPersonsField;

        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> ActPersonDamagesMessageId {
            get {
                return this.ActPersonDamagesMessageIdField;
            }
            set {
                if ((this.ActPersonDamagesMessageIdField.Equals(value) != true)) {
                    this.ActPersonDamagesMessageIdField = value;
                    this.RaisePropertyChanged("ActPersonDamagesMessageId");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public PersonForResponsibility[] AnotherPersonsForResponsibility {
            get {
                return this.AnotherPersonsForResponsibilityField;
            }
            set {
                if ((object.ReferenceEquals(this.AnotherPersonsForResponsibilityField, value) != true)) {
                    this.AnotherPersonsForResponsibilityField = value;
                    this.RaisePropertyChanged("AnotherPersonsForResponsibility");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public BankruptSupervisoryPerson[] BankruptSupervisoryPersons {
            get {
                return this.BankruptSupervisoryPersonsField;
            }
            set {
                if ((object.ReferenceEquals(this.BankruptSupervisoryPersonsField, value) != true)) {
                    this.BankruptSupervisoryPersonsField = value;
                    this.RaisePropertyChanged("BankruptSupervisoryPersons");
                }
            }
        }
    }
}
