namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActPersonSubsidiaryBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActPersonSubsidiaryBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.BankruptSupervisoryPerson[] BankruptSupervisoryPersonsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> DeclarationPersonSubsidiaryMessageIdField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> DeclarationPersonSubsidiaryMessageId {
            get {
                return this.DeclarationPersonSubsidiaryMessageIdField;
            }
            set {
                if ((this.DeclarationPersonSubsidiaryMessageIdField.Equals(value) != true)) {
                    this.DeclarationPersonSubsidiaryMessageIdField = value;
                    this.RaisePropertyChanged("DeclarationPersonSubsidiaryMessageId");
                }
            }
        }
    }
}
