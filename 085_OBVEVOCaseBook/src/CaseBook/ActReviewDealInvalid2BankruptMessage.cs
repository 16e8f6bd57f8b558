namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="ActReviewDealInvalid2BankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class ActReviewDealInvalid2BankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private ActInfo[] ActsField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> CourtDecisionNoticeDateField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public ActInfo[] Acts {
			get {
				return this.ActsField;
			}
			set {
				if ((object.ReferenceEquals(this.ActsField, value) != true)) {
					this.ActsField = value;
					this.RaisePropertyChanged("Acts");
				}
			}
		}
		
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
	}
}
