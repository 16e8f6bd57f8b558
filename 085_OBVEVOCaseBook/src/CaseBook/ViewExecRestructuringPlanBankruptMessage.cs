namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ViewExecRestructuringPlanBankruptMessage", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models.BankruptMessages")]
    public class ViewExecRestructuringPlanBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> DateEndRestructuringPlanExecutionField;
        
        [System.Runtime.Serialization.OptionalField()]
        private bool IncludedRegistryRequirmentsNotSatisfiedField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string PlaceOfAcquaintanceField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateEndRestructuringPlanExecution {
            get {
                return this.DateEndRestructuringPlanExecutionField;
            }
            set {
                if ((this.DateEndRestructuringPlanExecutionField.Equals(value) != true)) {
                    this.DateEndRestructuringPlanExecutionField = value;
                    this.RaisePropertyChanged("DateEndRestructuringPlanExecution");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IncludedRegistryRequirmentsNotSatisfied {
            get {
                return this.IncludedRegistryRequirmentsNotSatisfiedField;
            }
            set {
                if ((this.IncludedRegistryRequirmentsNotSatisfiedField.Equals(value) != true)) {
                    this.IncludedRegistryRequirmentsNotSatisfiedField = value;
                    this.RaisePropertyChanged("IncludedRegistryRequirmentsNotSatisfied");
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
