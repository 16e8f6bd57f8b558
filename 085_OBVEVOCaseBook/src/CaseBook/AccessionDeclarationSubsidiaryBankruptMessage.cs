namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="AccessionDeclarationSubsidiaryBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class AccessionDeclarationSubsidiaryBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<int> DeclarationPersonSubsidiaryMessageIdField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<int> DeclarationPersonSubsidiaryMessageId {
			get {
				return this.DeclarationPersonSubsidiaryMessageIdField;
			}
			set {
				if ((this.DeclarationPersonSubsidiaryMessageIdField.Equals(value) != true)) {
					this.DeclarationPersonSubsidiaryMessageIdField = value;
					this.RaisePropertyChanged("DeclarationPersonSubsidiaryMessageId");
				}
			}
		}
	}
}
