namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="ActDealInvalid2BankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class ActDealInvalid2BankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> CourtDecisionNoticeDateField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private DealInfo[] DealsField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> CourtDecisionNoticeDate {
			get {
				return this.CourtDecisionNoticeDateField;
			}
			set {
				if ((this.CourtDecisionNoticeDateField.Equals(value) != true)) {
					this.CourtDecisionNoticeDateField = value;
					this.RaisePropertyChanged("CourtDecisionNoticeDate");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public DealInfo[] Deals {
			get {
				return this.DealsField;
			}
			set {
				if ((object.ReferenceEquals(this.DealsField, value) != true)) {
					this.DealsField = value;
					this.RaisePropertyChanged("Deals");
				}
			}
		}
	}
}
