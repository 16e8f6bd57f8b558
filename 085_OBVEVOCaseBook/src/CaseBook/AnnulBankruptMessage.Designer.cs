namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AnnulBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class AnnulBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> IdAnnuledMessageField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LockAnnuledMessageReasonField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdAnnuledMessage {
            get {
                return this.IdAnnuledMessageField;
            }
            set {
                if ((this.IdAnnuledMessageField.Equals(value) != true)) {
                    this.IdAnnuledMessageField = value;
                    this.RaisePropertyChanged("IdAnnuledMessage");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LockAnnuledMessageReason {
            get {
                return this.LockAnnuledMessageReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.LockAnnuledMessageReasonField, value) != true)) {
                    this.LockAnnuledMessageReasonField = value;
                    this.RaisePropertyChanged("LockAnnuledMessageReason");
                }
            }
        }
    }
}
