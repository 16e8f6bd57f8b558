namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="TerminationAdministrationBankruptMessage", Namespace="")]
    public class TerminationAdministrationBankruptMessage : AdministrationBankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private MessageDataMessageInfoTerminationAdministrationCause CauseField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string OtherCauseDescriptionField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoTerminationAdministrationCause Cause {
            get {
                return this.CauseField;
            }
            set {
                if ((this.CauseField.Equals(value) != true)) {
                    this.CauseField = value;
                    this.RaisePropertyChanged("Cause");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string OtherCauseDescription {
            get {
                return this.OtherCauseDescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.OtherCauseDescriptionField, value) != true)) {
                    this.OtherCauseDescriptionField = value;
                    this.RaisePropertyChanged("OtherCauseDescription");
                }
            }
        }
    }
}
