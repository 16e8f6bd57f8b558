namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="CreditorChoiceRightSubsidiaryBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class CreditorChoiceRightSubsidiaryBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> SubsidiaryActDateField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<int> SubsidiaryMessageIdField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> SubsidiaryActDate {
			get {
				return this.SubsidiaryActDateField;
			}
			set {
				if ((this.SubsidiaryActDateField.Equals(value) != true)) {
					this.SubsidiaryActDateField = value;
					this.RaisePropertyChanged("SubsidiaryActDate");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<int> SubsidiaryMessageId {
			get {
				return this.SubsidiaryMessageIdField;
			}
			set {
				if ((this.SubsidiaryMessageIdField.Equals(value) != true)) {
					this.SubsidiaryMessageIdField = value;
					this.RaisePropertyChanged("SubsidiaryMessageId");
				}
			}
		}
	}
}
