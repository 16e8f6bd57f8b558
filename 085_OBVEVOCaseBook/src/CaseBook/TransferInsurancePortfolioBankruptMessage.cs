namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="TransferInsurancePortfolioBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class TransferInsurancePortfolioBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string AuthorityLimitationInfoField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> ExpectedDeliveryDateField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private InsuranceOrganizationInfo InsuranceOrganizationField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string PortfolioTransferReasonField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string AuthorityLimitationInfo {
			get {
				return this.AuthorityLimitationInfoField;
			}
			set {
				if ((object.ReferenceEquals(this.AuthorityLimitationInfoField, value) != true)) {
					this.AuthorityLimitationInfoField = value;
					this.RaisePropertyChanged("AuthorityLimitationInfo");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> ExpectedDeliveryDate {
			get {
				return this.ExpectedDeliveryDateField;
			}
			set {
				if ((this.ExpectedDeliveryDateField.Equals(value) != true)) {
					this.ExpectedDeliveryDateField = value;
					this.RaisePropertyChanged("ExpectedDeliveryDate");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public InsuranceOrganizationInfo InsuranceOrganization {
			get {
				return this.InsuranceOrganizationField;
			}
			set {
				if ((object.ReferenceEquals(this.InsuranceOrganizationField, value) != true)) {
					this.InsuranceOrganizationField = value;
					this.RaisePropertyChanged("InsuranceOrganization");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string PortfolioTransferReason {
			get {
				return this.PortfolioTransferReasonField;
			}
			set {
				if ((object.ReferenceEquals(this.PortfolioTransferReasonField, value) != true)) {
					this.PortfolioTransferReasonField = value;
					this.RaisePropertyChanged("PortfolioTransferReason");
				}
			}
		}
	}
}
