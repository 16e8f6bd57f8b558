namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="StartSettlementBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class StartSettlementBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> SettlementStartDateField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> SettlementStartDate {
			get {
				return this.SettlementStartDateField;
			}
			set {
				if ((this.SettlementStartDateField.Equals(value) != true)) {
					this.SettlementStartDateField = value;
					this.RaisePropertyChanged("SettlementStartDate");
				}
			}
		}
	}
}
