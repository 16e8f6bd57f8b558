namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="BeginExecutoryProcessBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class BeginExecutoryProcessBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DateBeginExecutoryProcessField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumberExecutoryProcessField;

        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateBeginExecutoryProcess {
            get {
                return this.DateBeginExecutoryProcessField;
            }
            set {
                if ((this.DateBeginExecutoryProcessField.Equals(value) != true)) {
                    this.DateBeginExecutoryProcessField = value;
                    this.RaisePropertyChanged("DateBeginExecutoryProcess");
                }
            }
        }
        
        /// <remarks/>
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
