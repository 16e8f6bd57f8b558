namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="CancelDeliberateBankruptcyBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class CancelDeliberateBankruptcyBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<int> IdCanceledMessageField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<int> IdCanceledMessage {
			get {
				return this.IdCanceledMessageField;
			}
			set {
				if ((this.IdCanceledMessageField.Equals(value) != true)) {
					this.IdCanceledMessageField = value;
					this.RaisePropertyChanged("IdCanceledMessage");
				}
			}
		}
	}
}
