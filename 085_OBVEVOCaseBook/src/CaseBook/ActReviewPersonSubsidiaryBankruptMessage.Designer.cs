namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActReviewPersonSubsidiaryBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActReviewPersonSubsidiaryBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> ActPersonSubsidiaryIdField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.BankruptSupervisoryPerson[] BankruptSupervisoryPersonsField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> ActPersonSubsidiaryId {
            get {
                return this.ActPersonSubsidiaryIdField;
            }
            set {
                if ((this.ActPersonSubsidiaryIdField.Equals(value) != true)) {
                    this.ActPersonSubsidiaryIdField = value;
                    this.RaisePropertyChanged("ActPersonSubsidiaryId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.BankruptSupervisoryPerson[] BankruptSupervisoryPersons {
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
