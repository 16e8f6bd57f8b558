namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ReceivingCreditorDemandBankruptMessage", Namespace="")]
    public class ReceivingCreditorDemandBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string CreditorNameField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> DemandDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<decimal> DemandSumField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string ReasonOccurenceField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CreditorName {
            get {
                return this.CreditorNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CreditorNameField, value) != true)) {
                    this.CreditorNameField = value;
                    this.RaisePropertyChanged("CreditorName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DemandDate {
            get {
                return this.DemandDateField;
            }
            set {
                if ((this.DemandDateField.Equals(value) != true)) {
                    this.DemandDateField = value;
                    this.RaisePropertyChanged("DemandDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> DemandSum {
            get {
                return this.DemandSumField;
            }
            set {
                if ((this.DemandSumField.Equals(value) != true)) {
                    this.DemandSumField = value;
                    this.RaisePropertyChanged("DemandSum");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReasonOccurence {
            get {
                return this.ReasonOccurenceField;
            }
            set {
                if ((object.ReferenceEquals(this.ReasonOccurenceField, value) != true)) {
                    this.ReasonOccurenceField = value;
                    this.RaisePropertyChanged("ReasonOccurence");
                }
            }
        }
    }
}
