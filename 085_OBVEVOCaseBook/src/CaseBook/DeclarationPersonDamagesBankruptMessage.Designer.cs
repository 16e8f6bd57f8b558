namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DeclarationPersonDamagesBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class DeclarationPersonDamagesBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.PersonForResponsibility[] AnotherPersonsForResponsibilityField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.BankruptSupervisoryPerson[] BankruptSupervisoryPersonsField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.PersonForResponsibility[] AnotherPersonsForResponsibility {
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
