namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="TransferAssertsForImplementationBankruptMessage", Namespace="")]
    public class TransferAssertsForImplementationBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> DateSubmitField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdBeginExeProcessMessageField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string NumberExecutoryProcessField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateSubmit {
            get {
                return this.DateSubmitField;
            }
            set {
                if ((this.DateSubmitField.Equals(value) != true)) {
                    this.DateSubmitField = value;
                    this.RaisePropertyChanged("DateSubmit");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdBeginExeProcessMessage {
            get {
                return this.IdBeginExeProcessMessageField;
            }
            set {
                if ((this.IdBeginExeProcessMessageField.Equals(value) != true)) {
                    this.IdBeginExeProcessMessageField = value;
                    this.RaisePropertyChanged("IdBeginExeProcessMessage");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NumberExecutoryProcess {
            get {
                return this.NumberExecutoryProcessField;
            }
            set {
                if ((object.ReferenceEquals(this.NumberExecutoryProcessField, value) != true)) {
                    this.NumberExecutoryProcessField = value;
                    this.RaisePropertyChanged("NumberExecutoryProcess");
                }
            }
        }
    }
}
