namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ViewDraftRestructuringPlanBankruptMessage", Namespace="")]
    public class ViewDraftRestructuringPlanBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string PlaceOfAcquaintanceField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> BankruptcyAcknowledgmentAndStartOfRestructuringMessageId {
            get {
                return this.BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField;
            }
            set {
                if ((this.BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField.Equals(value) != true)) {
                    this.BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField = value;
                    this.RaisePropertyChanged("BankruptcyAcknowledgmentAndStartOfRestructuringMessageId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PlaceOfAcquaintance {
            get {
                return this.PlaceOfAcquaintanceField;
            }
            set {
                if ((object.ReferenceEquals(this.PlaceOfAcquaintanceField, value) != true)) {
                    this.PlaceOfAcquaintanceField = value;
                    this.RaisePropertyChanged("PlaceOfAcquaintance");
                }
            }
        }
    }
}
