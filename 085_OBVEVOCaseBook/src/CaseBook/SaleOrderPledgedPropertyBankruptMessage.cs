namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="SaleOrderPledgedPropertyBankruptMessage", Namespace="")]
    public class SaleOrderPledgedPropertyBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string AdditionalTextField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdTradePlaceField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ArrayOfPledgedPropertyLotPledgedPropertyLot[] LotTableField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string TradeSiteField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AdditionalText {
            get {
                return this.AdditionalTextField;
            }
            set {
                if ((object.ReferenceEquals(this.AdditionalTextField, value) != true)) {
                    this.AdditionalTextField = value;
                    this.RaisePropertyChanged("AdditionalText");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdTradePlace {
            get {
                return this.IdTradePlaceField;
            }
            set {
                if ((this.IdTradePlaceField.Equals(value) != true)) {
                    this.IdTradePlaceField = value;
                    this.RaisePropertyChanged("IdTradePlace");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ArrayOfPledgedPropertyLotPledgedPropertyLot[] LotTable {
            get {
                return this.LotTableField;
            }
            set {
                if ((object.ReferenceEquals(this.LotTableField, value) != true)) {
                    this.LotTableField = value;
                    this.RaisePropertyChanged("LotTable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> MeetingDate {
            get {
                return this.MeetingDateField;
            }
            set {
                if ((this.MeetingDateField.Equals(value) != true)) {
                    this.MeetingDateField = value;
                    this.RaisePropertyChanged("MeetingDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TradeSite {
            get {
                return this.TradeSiteField;
            }
            set {
                if ((object.ReferenceEquals(this.TradeSiteField, value) != true)) {
                    this.TradeSiteField = value;
                    this.RaisePropertyChanged("TradeSite");
                }
            }
        }
    }
}
