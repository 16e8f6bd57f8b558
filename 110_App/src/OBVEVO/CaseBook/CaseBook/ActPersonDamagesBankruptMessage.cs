namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActPersonDamagesBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActPersonDamagesBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PersonForResponsibility[] AnotherPersonsForResponsibilityField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankruptSupervisoryPerson[] BankruptSupervisoryPersonsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> DeclarationPersonDamagesMessageIdField;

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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> DeclarationPersonDamagesMessageId {
            get {
                return this.DeclarationPersonDamagesMessageIdField;
            }
            set {
                if ((this.DeclarationPersonDamagesMessageIdField.Equals(value) != true)) {
                    this.DeclarationPersonDamagesMessageIdField = value;
                    this.RaisePropertyChanged("DeclarationPersonDamagesMessageId");
                }
            }
        }
    }
}
