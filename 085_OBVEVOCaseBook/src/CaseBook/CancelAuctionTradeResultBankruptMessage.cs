namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="CancelAuctionTradeResultBankruptMessage", Namespace="")]
    public class CancelAuctionTradeResultBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string CancellationReasonField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdCanceledMessageField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CancellationReason {
            get {
                return this.CancellationReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.CancellationReasonField, value) != true)) {
                    this.CancellationReasonField = value;
                    this.RaisePropertyChanged("CancellationReason");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdCanceledMessage {
            get {
                return this.IdCanceledMessageField;
            }
            set {
                if ((this.IdCanceledMessageField.Equals(value) != true)) {
                    this.IdCanceledMessageField = value;
                    this.RaisePropertyChanged("IdCanceledMessage");
                }
            }
        }
    }
}
