namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActPersonSubsidiaryBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActPersonSubsidiaryBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankruptSupervisoryPerson[] BankruptSupervisoryPersonsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> DeclarationPersonSubsidiaryMessageIdField;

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
        
        /// <remarks/>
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
