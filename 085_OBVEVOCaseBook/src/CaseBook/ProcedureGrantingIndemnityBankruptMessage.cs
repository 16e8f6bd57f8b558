namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="ProcedureGrantingIndemnityBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class ProcedureGrantingIndemnityBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string ConsestApplicationPeriodField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string PropertyFamiliarizationProcedureField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string PropertyIndemnityOfferField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string ConsestApplicationPeriod {
			get {
				return this.ConsestApplicationPeriodField;
			}
			set {
				if ((object.ReferenceEquals(this.ConsestApplicationPeriodField, value) != true)) {
					this.ConsestApplicationPeriodField = value;
					this.RaisePropertyChanged("ConsestApplicationPeriod");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string PropertyFamiliarizationProcedure {
			get {
				return this.PropertyFamiliarizationProcedureField;
			}
			set {
				if ((object.ReferenceEquals(this.PropertyFamiliarizationProcedureField, value) != true)) {
					this.PropertyFamiliarizationProcedureField = value;
					this.RaisePropertyChanged("PropertyFamiliarizationProcedure");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string PropertyIndemnityOffer {
			get {
				return this.PropertyIndemnityOfferField;
			}
			set {
				if ((object.ReferenceEquals(this.PropertyIndemnityOfferField, value) != true)) {
					this.PropertyIndemnityOfferField = value;
					this.RaisePropertyChanged("PropertyIndemnityOffer");
				}
			}
		}
	}
}
