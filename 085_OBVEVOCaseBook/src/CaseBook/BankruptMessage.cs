namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="BankruptMessage", Namespace="")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ViewExecRestructuringPlanBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActPersonDamagesBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActPersonSubsidiaryBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActReviewDealInvalidBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActReviewPersonDamagesBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActReviewPersonSubsidiaryBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AnnulBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AppointAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TerminationAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AssertReturningBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AuctionBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeAuctionBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(BankPaymentBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(BeginExecutoryProcessBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(BuyingPropertyBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(CommitteeBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(CommitteeResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(CourtAssertAcceptanceBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DealInvalidBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DecisionBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DeclarationPersonDamagesBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DeclarationPersonSubsidiaryBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DeliberateBankruptcyBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeDeliberateBankruptcyBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DemandAnnouncementBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(FinancialStateInformationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(IntentionCreditOrgBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(LiabilitiesCreditOrgBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(MeetingBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(MeetingResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(MeetingWorkerBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(MeetingWorkerResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OtherBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(PerformanceCreditOrgBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(PropertyEvaluationReportBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(PropertyInventoryResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ReceivingCreditorDemandBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(SaleContractResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(SaleOrderPledgedPropertyBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TradeResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TransferAssertsForImplementationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ViewDraftRestructuringPlanBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(RebuttalBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(BankOpenAccountDebtorBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(CancelAuctionTradeResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(RightUnsoldAssetBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ProcedureGrantingIndemnityBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(CreditorChoiceRightSubsidiaryBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AccessionDeclarationSubsidiaryBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OrderAndTimingCalculationsBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(InformationAboutBankruptcyBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(EstimatesAndUnsoldAssetsBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ExtensionAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(StartSettlementBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ProcessInventoryDebtorBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(CancelDeliberateBankruptcyBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActDealInvalid2BankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActReviewDealInvalid2BankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(SaleContractResult2BankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeSaleContractResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(EstimatesCurrentExpensesBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ImpendingTransferAssetsBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(MeetingPartBuildResultBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(MeetingParticipantsBuildingBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(PartBuildMonetaryClaimBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ReducingSizeShareCapitalBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(RemainingAssetsAndRightBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(SelectionPurchaserAssetsBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TransferAssetsBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TransferInsurancePortfolioBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TransferOwnershipRealEstateBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TransferResponsibilitiesFundBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ActDealInvalidBankruptMessage))]
    public class BankruptMessage : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string CaseNumberField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string CommissionerNameField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string CommissionerOrganisationNameField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string DebtorAddressField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string DebtorNameField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string NoteField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string NumberField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> PublishDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private int IdField;
        
        [System.Runtime.Serialization.OptionalField()]
        private BankruptMessageAttachedFile[] AttachedFilesField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string OrganizationNameField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseNumber {
            get {
                return this.CaseNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.CaseNumberField, value) != true)) {
                    this.CaseNumberField = value;
                    this.RaisePropertyChanged("CaseNumber");
                }
            }
        }

    [System.Runtime.Serialization.DataMemberAttribute()]
        public string CommissionerName {
            get {
                return this.CommissionerNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CommissionerNameField, value) != true)) {
                    this.CommissionerNameField = value;
                    this.RaisePropertyChanged("CommissionerName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CommissionerOrganisationName {
            get {
                return this.CommissionerOrganisationNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CommissionerOrganisationNameField, value) != true)) {
                    this.CommissionerOrganisationNameField = value;
                    this.RaisePropertyChanged("CommissionerOrganisationName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DebtorAddress {
            get {
                return this.DebtorAddressField;
            }
            set {
                if ((object.ReferenceEquals(this.DebtorAddressField, value) != true)) {
                    this.DebtorAddressField = value;
                    this.RaisePropertyChanged("DebtorAddress");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DebtorName {
            get {
                return this.DebtorNameField;
            }
            set {
                if ((object.ReferenceEquals(this.DebtorNameField, value) != true)) {
                    this.DebtorNameField = value;
                    this.RaisePropertyChanged("DebtorName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Note {
            get {
                return this.NoteField;
            }
            set {
                if ((object.ReferenceEquals(this.NoteField, value) != true)) {
                    this.NoteField = value;
                    this.RaisePropertyChanged("Note");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Number {
            get {
                return this.NumberField;
            }
            set {
                if ((object.ReferenceEquals(this.NumberField, value) != true)) {
                    this.NumberField = value;
                    this.RaisePropertyChanged("Number");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> PublishDate {
            get {
                return this.PublishDateField;
            }
            set {
                if ((this.PublishDateField.Equals(value) != true)) {
                    this.PublishDateField = value;
                    this.RaisePropertyChanged("PublishDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public int Id {
            get {
                return this.IdField;
            }
            set {
                if ((this.IdField.Equals(value) != true)) {
                    this.IdField = value;
                    this.RaisePropertyChanged("Id");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public BankruptMessageAttachedFile[] AttachedFiles {
            get {
                return this.AttachedFilesField;
            }
            set {
                if ((object.ReferenceEquals(this.AttachedFilesField, value) != true)) {
                    this.AttachedFilesField = value;
                    this.RaisePropertyChanged("AttachedFiles");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public string OrganizationName {
            get {
                return this.OrganizationNameField;
            }
            set {
                if ((object.ReferenceEquals(this.OrganizationNameField, value) != true)) {
                    this.OrganizationNameField = value;
                    this.RaisePropertyChanged("OrganizationName");
                }
            }
        }

    [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler PropertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler PropertyChanged1 = this.PropertyChangedEvent;
                do {
                    PropertyChanged2 = PropertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged2, value)));
                    PropertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, PropertyChanged3, PropertyChanged2);
                }
                while ((PropertyChanged1 != PropertyChanged2));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler PropertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler PropertyChanged1 = this.PropertyChangedEvent;
                do {
                    PropertyChanged2 = PropertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged2, value)));
                    PropertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, PropertyChanged3, PropertyChanged2);
                }
                while ((PropertyChanged1 != PropertyChanged2));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
