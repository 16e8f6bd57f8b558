namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="ChangeDeliberateBankruptcyBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class ChangeDeliberateBankruptcyBankruptMessage : OBVEVO.CaseBook.CaseBook.DeliberateBankruptcyBankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<int> IdChangedMessageField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<int> IdChangedMessage {
			get {
				return this.IdChangedMessageField;
			}
			set {
				if ((this.IdChangedMessageField.Equals(value) != true)) {
					this.IdChangedMessageField = value;
					this.RaisePropertyChanged("IdChangedMessage");
				}
			}
		}
	}
}
