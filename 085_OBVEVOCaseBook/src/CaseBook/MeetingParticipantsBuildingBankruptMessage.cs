namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="MeetingParticipantsBuildingBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class MeetingParticipantsBuildingBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string MaterialsFamiliarizationOrderField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> MeetingDateField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string MeetingSiteField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string MembersRegistrationOrderField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string NoticeField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string MaterialsFamiliarizationOrder {
			get {
				return this.MaterialsFamiliarizationOrderField;
			}
			set {
				if ((object.ReferenceEquals(this.MaterialsFamiliarizationOrderField, value) != true)) {
					this.MaterialsFamiliarizationOrderField = value;
					this.RaisePropertyChanged("MaterialsFamiliarizationOrder");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> MeetingDate {
			get {
				return this.MeetingDateField;
			}
			set {
				if ((this.MeetingDateField.Equals(value) != true)) {
					this.MeetingDateField = value;
					this.RaisePropertyChanged("MeetingDate");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string MeetingSite {
			get {
				return this.MeetingSiteField;
			}
			set {
				if ((object.ReferenceEquals(this.MeetingSiteField, value) != true)) {
					this.MeetingSiteField = value;
					this.RaisePropertyChanged("MeetingSite");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string MembersRegistrationOrder {
			get {
				return this.MembersRegistrationOrderField;
			}
			set {
				if ((object.ReferenceEquals(this.MembersRegistrationOrderField, value) != true)) {
					this.MembersRegistrationOrderField = value;
					this.RaisePropertyChanged("MembersRegistrationOrder");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string Notice {
			get {
				return this.NoticeField;
			}
			set {
				if ((object.ReferenceEquals(this.NoticeField, value) != true)) {
					this.NoticeField = value;
					this.RaisePropertyChanged("Notice");
				}
			}
		}
	}
}
