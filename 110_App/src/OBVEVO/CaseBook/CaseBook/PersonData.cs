namespace OBVEVO.CaseBook.CaseBook {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="SaleContractResult2BankruptMessage", Namespace="")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeSaleContractResultBankruptMessage))]
    public class SaleContractResult2BankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SaleContractInfo[] ContractsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> IdAuctionMessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TradeNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TradePlaceNameField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public SaleContractInfo[] Contracts {
            get {
                return this.ContractsField;
            }
            set {
                if ((object.ReferenceEquals(this.ContractsField, value) != true)) {
                    this.ContractsField = value;
                    this.RaisePropertyChanged("Contracts");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdAuctionMessage {
            get {
                return this.IdAuctionMessageField;
            }
            set {
                if ((this.IdAuctionMessageField.Equals(value) != true)) {
                    this.IdAuctionMessageField = value;
                    this.RaisePropertyChanged("IdAuctionMessage");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TradeNumber {
            get {
                return this.TradeNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.TradeNumberField, value) != true)) {
                    this.TradeNumberField = value;
                    this.RaisePropertyChanged("TradeNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TradePlaceName {
            get {
                return this.TradePlaceNameField;
            }
            set {
                if ((object.ReferenceEquals(this.TradePlaceNameField, value) != true)) {
                    this.TradePlaceNameField = value;
                    this.RaisePropertyChanged("TradePlaceName");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="TransferInsurancePortfolioBankruptMessage", Namespace="")]
    public class TransferInsurancePortfolioBankruptMessage : BankruptMessage {
        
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="TransferOwnershipRealEstateBankruptMessage", Namespace="")]
    public class TransferOwnershipRealEstateBankruptMessage : BankruptMessage {
        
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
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
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CaseNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CommissionerNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CommissionerOrganisationNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DebtorAddressField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DebtorNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NoteField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> PublishDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int IdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankruptMessageAttachedFile[] AttachedFilesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OrganizationNameField;

        [System.ComponentModel.Browsable(false)]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="AdministrationBankruptMessage", Namespace="")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AppointAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChangeAdministrationBankruptMessage))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TerminationAdministrationBankruptMessage))]
    public class AdministrationBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DecisionDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DecisionNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DecisionNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AdministrationMessageContentDirector DirectorField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DecisionDate {
            get {
                return this.DecisionDateField;
            }
            set {
                if ((this.DecisionDateField.Equals(value) != true)) {
                    this.DecisionDateField = value;
                    this.RaisePropertyChanged("DecisionDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DecisionName {
            get {
                return this.DecisionNameField;
            }
            set {
                if ((object.ReferenceEquals(this.DecisionNameField, value) != true)) {
                    this.DecisionNameField = value;
                    this.RaisePropertyChanged("DecisionName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DecisionNumber {
            get {
                return this.DecisionNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.DecisionNumberField, value) != true)) {
                    this.DecisionNumberField = value;
                    this.RaisePropertyChanged("DecisionNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public AdministrationMessageContentDirector Director {
            get {
                return this.DirectorField;
            }
            set {
                if ((object.ReferenceEquals(this.DirectorField, value) != true)) {
                    this.DirectorField = value;
                    this.RaisePropertyChanged("Director");
                }
            }
        }
    }
}
