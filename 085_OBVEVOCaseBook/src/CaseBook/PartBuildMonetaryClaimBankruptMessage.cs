namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="PartBuildMonetaryClaimBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class PartBuildMonetaryClaimBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string ArbitralCourtField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string ConsequencesField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string ArbitralCourt {
			get {
				return this.ArbitralCourtField;
			}
			set {
				if ((object.ReferenceEquals(this.ArbitralCourtField, value) != true)) {
					this.ArbitralCourtField = value;
					this.RaisePropertyChanged("ArbitralCourt");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string Consequences {
			get {
				return this.ConsequencesField;
			}
			set {
				if ((object.ReferenceEquals(this.ConsequencesField, value) != true)) {
					this.ConsequencesField = value;
					this.RaisePropertyChanged("Consequences");
				}
			}
		}
	}
}
