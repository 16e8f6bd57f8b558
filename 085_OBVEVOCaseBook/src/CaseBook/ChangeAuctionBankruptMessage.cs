namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ChangeAuctionBankruptMessage", Namespace="")]
    public class ChangeAuctionBankruptMessage : AuctionBankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string ChangeReasonField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdChangedMessageField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ChangeReason {
            get {
                return this.ChangeReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeReasonField, value) != true)) {
                    this.ChangeReasonField = value;
                    this.RaisePropertyChanged("ChangeReason");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdChangedMessage {
            get {
                return this.IdChangedMessageField;
            }
            set {
                if ((this.IdChangedMessageField.Equals(value) != true)) {
                    this.IdChangedMessageField = value;
                    this.RaisePropertyChanged("IdChangedMessage");
                }
            }
        }
    }
}
