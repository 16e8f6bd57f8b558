namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="TradeResultBankruptMessage", Namespace="")]
    public class TradeResultBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdAuctionMessageField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ArrayOfTradeResultLotTradeResultLot[] LotTableField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdAuctionMessage {
            get {
                return this.IdAuctionMessageField;
            }
            set {
                if ((this.IdAuctionMessageField.Equals(value) != true)) {
                    this.IdAuctionMessageField = value;
                    this.RaisePropertyChanged("IdAuctionMessage");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ArrayOfTradeResultLotTradeResultLot[] LotTable {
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
    }
}
