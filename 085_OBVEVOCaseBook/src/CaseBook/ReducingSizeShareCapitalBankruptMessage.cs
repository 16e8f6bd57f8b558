namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="ReducingSizeShareCapitalBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class ReducingSizeShareCapitalBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<decimal> CharterCapitalSumField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private bool IncreaseCapitalDecisionCanceledField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> NormativeActAdoptionDateField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<decimal> CharterCapitalSum {
			get {
				return this.CharterCapitalSumField;
			}
			set {
				if ((this.CharterCapitalSumField.Equals(value) != true)) {
					this.CharterCapitalSumField = value;
					this.RaisePropertyChanged("CharterCapitalSum");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public bool IncreaseCapitalDecisionCanceled {
			get {
				return this.IncreaseCapitalDecisionCanceledField;
			}
			set {
				if ((this.IncreaseCapitalDecisionCanceledField.Equals(value) != true)) {
					this.IncreaseCapitalDecisionCanceledField = value;
					this.RaisePropertyChanged("IncreaseCapitalDecisionCanceled");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> NormativeActAdoptionDate {
			get {
				return this.NormativeActAdoptionDateField;
			}
			set {
				if ((this.NormativeActAdoptionDateField.Equals(value) != true)) {
					this.NormativeActAdoptionDateField = value;
					this.RaisePropertyChanged("NormativeActAdoptionDate");
				}
			}
		}
	}
}
