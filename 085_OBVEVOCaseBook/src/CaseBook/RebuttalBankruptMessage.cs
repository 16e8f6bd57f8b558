namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RebuttalBankruptMessage", Namespace="")]
    public class RebuttalBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdRebuttedMessageField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdRebuttedMessage {
            get {
                return this.IdRebuttedMessageField;
            }
            set {
                if ((this.IdRebuttedMessageField.Equals(value) != true)) {
                    this.IdRebuttedMessageField = value;
                    this.RaisePropertyChanged("IdRebuttedMessage");
                }
            }
        }
    }
}
