namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="SaleContractResult2BankruptMessage", Namespace="")]
	[System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeSaleContractResultBankruptMessage))]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class SaleContractResult2BankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private SaleContractInfo[] ContractsField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<int> IdAuctionMessageField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string TradeNumberField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string TradePlaceNameField;
		
        [System.Runtime.Serialization.DataMemberAttribute()]
		public SaleContractInfo[] Contracts {
			get {
				return this.ContractsField;
			}
			set {
				if ((object.ReferenceEquals(this.ContractsField, value) != true)) {
					this.ContractsField = value;
					this.RaisePropertyChanged("Contracts");
				}
			}
		}
		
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
		public string TradeNumber {
			get {
				return this.TradeNumberField;
			}
			set {
				if ((object.ReferenceEquals(this.TradeNumberField, value) != true)) {
					this.TradeNumberField = value;
					this.RaisePropertyChanged("TradeNumber");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string TradePlaceName {
			get {
				return this.TradePlaceNameField;
			}
			set {
				if ((object.ReferenceEquals(this.TradePlaceNameField, value) != true)) {
					this.TradePlaceNameField = value;
					this.RaisePropertyChanged("TradePlaceName");
				}
			}
		}
    }
}
