namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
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
        private OBVEVO.CaseBook.CaseBook.DecisionType DecisionTypeField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.DecisionType DecisionType {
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
