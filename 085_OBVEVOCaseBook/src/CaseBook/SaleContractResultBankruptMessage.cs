namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="SaleContractResultBankruptMessage", Namespace="")]
    public class SaleContractResultBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> DateContractField;
        
        [System.Runtime.Serialization.OptionalField()]
        private MessageDataMessageInfoSaleContractResultFailureWinnerInfo FailureWinnerInfoField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<decimal> PriceField;
        
        [System.Runtime.Serialization.OptionalField()]
        private MessageDataMessageInfoSaleContractResultPurchaserInfo PurchaserInfoField;
        
        [System.Runtime.Serialization.OptionalField()]
        private MessageDataMessageInfoSaleContractResultSaleContractResultType SaleContractResultTypeField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateContract {
            get {
                return this.DateContractField;
            }
            set {
                if ((this.DateContractField.Equals(value) != true)) {
                    this.DateContractField = value;
                    this.RaisePropertyChanged("DateContract");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoSaleContractResultFailureWinnerInfo FailureWinnerInfo {
            get {
                return this.FailureWinnerInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.FailureWinnerInfoField, value) != true)) {
                    this.FailureWinnerInfoField = value;
                    this.RaisePropertyChanged("FailureWinnerInfo");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> Price {
            get {
                return this.PriceField;
            }
            set {
                if ((this.PriceField.Equals(value) != true)) {
                    this.PriceField = value;
                    this.RaisePropertyChanged("Price");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoSaleContractResultPurchaserInfo PurchaserInfo {
            get {
                return this.PurchaserInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.PurchaserInfoField, value) != true)) {
                    this.PurchaserInfoField = value;
                    this.RaisePropertyChanged("PurchaserInfo");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoSaleContractResultSaleContractResultType SaleContractResultType {
            get {
                return this.SaleContractResultTypeField;
            }
            set {
                if ((this.SaleContractResultTypeField.Equals(value) != true)) {
                    this.SaleContractResultTypeField = value;
                    this.RaisePropertyChanged("SaleContractResultType");
                }
            }
        }
    }
}
