namespace OBVEVO.CaseBook.CaseBook {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="TransferOwnershipRealEstateBankruptMessage", Namespace="")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	public class TransferOwnershipRealEstateBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string AcquirerAddressField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string AcquirerInnField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string AcquirerNameField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private string AcquirerOgrnField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> CourtDecisionDateField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private LandPlot[] LandPlotsField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private System.Nullable<System.DateTime> TransferOwnershipStateRegistrationDateField;
		
		[System.Runtime.Serialization.OptionalFieldAttribute()]
		private UncompletedBuildingProject[] UncompletedBuildingProjectsField;
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string AcquirerAddress {
			get {
				return this.AcquirerAddressField;
			}
			set {
				if ((object.ReferenceEquals(this.AcquirerAddressField, value) != true)) {
					this.AcquirerAddressField = value;
					this.RaisePropertyChanged("AcquirerAddress");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string AcquirerInn {
			get {
				return this.AcquirerInnField;
			}
			set {
				if ((object.ReferenceEquals(this.AcquirerInnField, value) != true)) {
					this.AcquirerInnField = value;
					this.RaisePropertyChanged("AcquirerInn");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string AcquirerName {
			get {
				return this.AcquirerNameField;
			}
			set {
				if ((object.ReferenceEquals(this.AcquirerNameField, value) != true)) {
					this.AcquirerNameField = value;
					this.RaisePropertyChanged("AcquirerName");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string AcquirerOgrn {
			get {
				return this.AcquirerOgrnField;
			}
			set {
				if ((object.ReferenceEquals(this.AcquirerOgrnField, value) != true)) {
					this.AcquirerOgrnField = value;
					this.RaisePropertyChanged("AcquirerOgrn");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> CourtDecisionDate {
			get {
				return this.CourtDecisionDateField;
			}
			set {
				if ((this.CourtDecisionDateField.Equals(value) != true)) {
					this.CourtDecisionDateField = value;
					this.RaisePropertyChanged("CourtDecisionDate");
				}
			}
		}
		
        /// <summary>
        /// Land-plot
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
		public LandPlot[] LandPlots {
			get {
				return this.LandPlotsField;
			}
			set {
				if ((object.ReferenceEquals(this.LandPlotsField, value) != true)) {
					this.LandPlotsField = value;
					this.RaisePropertyChanged("LandPlots");
				}
			}
		}
		
		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> TransferOwnershipStateRegistrationDate {
			get {
				return this.TransferOwnershipStateRegistrationDateField;
			}
			set {
				if ((this.TransferOwnershipStateRegistrationDateField.Equals(value) != true)) {
					this.TransferOwnershipStateRegistrationDateField = value;
					this.RaisePropertyChanged("TransferOwnershipStateRegistrationDate");
				}
			}
		}
		
        [System.Runtime.Serialization.DataMemberAttribute()]
		public UncompletedBuildingProject[] UncompletedBuildingProjects {
			get {
				return this.UncompletedBuildingProjectsField;
			}
			set {
				if ((object.ReferenceEquals(this.UncompletedBuildingProjectsField, value) != true)) {
					this.UncompletedBuildingProjectsField = value;
					this.RaisePropertyChanged("UncompletedBuildingProjects");
				}
			}
		}
	}
}
