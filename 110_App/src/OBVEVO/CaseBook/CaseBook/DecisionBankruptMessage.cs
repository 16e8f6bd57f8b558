namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DecisionBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class DecisionBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CourtNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DecisionDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DecisionType DecisionTypeField;

        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CourtName {
            get {
                return this.CourtNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CourtNameField, value) != true)) {
                    this.CourtNameField = value;
                    this.RaisePropertyChanged("CourtName");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DecisionDate {
            get {
                return this.DecisionDateField;
            }
            set {
                if ((this.DecisionDateField.Equals(value) != true)) {
                    this.DecisionDateField = value;
                    this.RaisePropertyChanged("DecisionDate");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DecisionType DecisionType {
            get {
                return this.DecisionTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.DecisionTypeField, value) != true)) {
                    this.DecisionTypeField = value;
                    this.RaisePropertyChanged("DecisionType");
                }
            }
        }
    }
}
