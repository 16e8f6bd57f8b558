namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="ChangeSaleContractResultBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class ChangeSaleContractResultBankruptMessage : OBVEVO.CaseBook.CaseBook.SaleContractResult2BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string ChangeReasonField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<int> ChangedMessageIdField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string ChangeReason {
			get {
				return this.ChangeReasonField;
			}
			set {
				if ((object.ReferenceEquals(this.ChangeReasonField, value) != true)) {
					this.ChangeReasonField = value;
					this.RaisePropertyChanged("ChangeReason");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<int> ChangedMessageId {
			get {
				return this.ChangedMessageIdField;
			}
			set {
				if ((this.ChangedMessageIdField.Equals(value) != true)) {
					this.ChangedMessageIdField = value;
					this.RaisePropertyChanged("ChangedMessageId");
				}
			}
		}
	}
}
