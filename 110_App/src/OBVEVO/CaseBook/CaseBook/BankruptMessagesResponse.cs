namespace OBVEVO.CaseBook.CaseBook {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="BankruptMessagesResponse", Namespace="")]
    public class BankruptMessagesResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActDealInvalidBankruptMessage[] ActDealInvalidMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActPersonDamagesBankruptMessage[] ActPersonDamageMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActPersonSubsidiaryBankruptMessage[] ActPersonSubsidiaryMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewDealInvalidBankruptMessage[] ActReviewDealInvalidMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewPersonDamagesBankruptMessage[] ActReviewPersonDamageMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewPersonSubsidiaryBankruptMessage[] ActReviewPersonSubsidiaryMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AnnulBankruptMessage[] AnnulMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AppointAdministrationBankruptMessage[] AppointAdministrationMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AssertReturningBankruptMessage[] AssertReturningMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AuctionBankruptMessage[] AuctionMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankPaymentBankruptMessage[] BankPaymentBankruptMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BeginExecutoryProcessBankruptMessage[] BeginExecutoryProcessMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BuyingPropertyBankruptMessage[] BuyingPropertyMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ChangeAdministrationBankruptMessage[] ChangeAdministrationMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CommitteeBankruptMessage[] CommitteeMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CommitteeResultBankruptMessage[] CommitteeResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CourtAssertAcceptanceBankruptMessage[] CourtAssertAcceptanceMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DealInvalidBankruptMessage[] DealInvalidMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DecisionBankruptMessage[] DecisionMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeclarationPersonDamagesBankruptMessage[] DeclarationPersonDamageMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeclarationPersonSubsidiaryBankruptMessage[] DeclarationPersonSubsidiaryMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeliberateBankruptcyBankruptMessage[] DeliberateBankruptcyMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DemandAnnouncementBankruptMessage[] DemandAnnouncementMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private FinancialStateInformationBankruptMessage[] FinancialStateInformationMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private IntentionCreditOrgBankruptMessage[] IntentionCreditOrgMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private LiabilitiesCreditOrgBankruptMessage[] LiabilitiesCreditOrgMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingBankruptMessage[] MeetingMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingResultBankruptMessage[] MeetingResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingWorkerBankruptMessage[] MeetingWorkerMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingWorkerResultBankruptMessage[] MeetingWorkerResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OtherBankruptMessage[] OtherMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int PageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int PagesCountField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PerformanceCreditOrgBankruptMessage[] PerformanceCreditOrgMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PropertyEvaluationReportBankruptMessage[] PropertyEvaluationReportMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PropertyInventoryResultBankruptMessage[] PropertyInventoryResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ReceivingCreditorDemandBankruptMessage[] ReceivingCreditorDemandMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SaleContractResultBankruptMessage[] SaleContractResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SaleOrderPledgedPropertyBankruptMessage[] SaleOrderPledgedPropertyMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int SizeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TerminationAdministrationBankruptMessage[] TerminationAdministrationMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalCountField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TradeResultBankruptMessage[] TradeResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TransferAssertsForImplementationBankruptMessage[] TransferAssertsForImplementationMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ViewDraftRestructuringPlanBankruptMessage[] ViewDraftRestructuringPlanMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ViewExecRestructuringPlanBankruptMessage[] ViewExecRestructuringPlanMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RebuttalBankruptMessage[] RebuttalMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankOpenAccountDebtorBankruptMessage[] BankOpenAccountDebtorMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CancelAuctionTradeResultBankruptMessage[] CancelAuctionTradeResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ChangeAuctionBankruptMessage[] ChangeAuctionMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RightUnsoldAssetBankruptMessage[] RightUnsoldAssetMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ProcedureGrantingIndemnityBankruptMessage[] ProcedureGrantingIndemnityMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CreditorChoiceRightSubsidiaryBankruptMessage[] CreditorChoiceRightSubsidiaryMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AccessionDeclarationSubsidiaryBankruptMessage[] AccessionDeclarationSubsidiaryMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OrderAndTimingCalculationsBankruptMessage[] OrderAndTimingCalculationsMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private InformationAboutBankruptcyBankruptMessage[] InformationAboutBankruptcyMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private EstimatesAndUnsoldAssetsBankruptMessage[] EstimatesAndUnsoldAssetsMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ExtensionAdministrationBankruptMessage[] ExtensionAdministrationMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private StartSettlementBankruptMessage[] StartSettlementMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ProcessInventoryDebtorBankruptMessage[] ProcessInventoryDebtorMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CancelDeliberateBankruptcyBankruptMessage[] CancelDeliberateBankruptcyMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ChangeDeliberateBankruptcyBankruptMessage[] ChangeDeliberateBankruptcyMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActDealInvalid2BankruptMessage[] ActDealInvalid2MessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewDealInvalid2BankruptMessage[] ActReviewDealInvalid2MessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ChangeSaleContractResultBankruptMessage[] ChangeSaleContractResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private EstimatesCurrentExpensesBankruptMessage[] EstimatesCurrentExpensesMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ImpendingTransferAssetsBankruptMessage[] ImpendingTransferAssetsMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingPartBuildResultBankruptMessage[] MeetingPartBuildResultMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingParticipantsBuildingBankruptMessage[] MeetingParticipantsBuildingMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PartBuildMonetaryClaimBankruptMessage[] PartBuildMonetaryClaimMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ReducingSizeShareCapitalBankruptMessage[] ReducingSizeShareCapitalMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RemainingAssetsAndRightBankruptMessage[] RemainingAssetsAndRightMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SaleContractResult2BankruptMessage[] SaleContractResult2MessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelectionPurchaserAssetsBankruptMessage[] SelectionPurchaserAssetsMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TransferAssetsBankruptMessage[] TransferAssetsMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TransferInsurancePortfolioBankruptMessage[] TransferInsurancePortfolioMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TransferOwnershipRealEstateBankruptMessage[] TransferOwnershipRealEstateMessagesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TransferResponsibilitiesFundBankruptMessage[] TransferResponsibilitiesFundMessagesField;
        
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
        public ActDealInvalidBankruptMessage[] ActDealInvalidMessages {
            get {
                return this.ActDealInvalidMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActDealInvalidMessagesField, value) != true)) {
                    this.ActDealInvalidMessagesField = value;
                    this.RaisePropertyChanged("ActDealInvalidMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActPersonDamagesBankruptMessage[] ActPersonDamageMessages {
            get {
                return this.ActPersonDamageMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActPersonDamageMessagesField, value) != true)) {
                    this.ActPersonDamageMessagesField = value;
                    this.RaisePropertyChanged("ActPersonDamageMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActPersonSubsidiaryBankruptMessage[] ActPersonSubsidiaryMessages {
            get {
                return this.ActPersonSubsidiaryMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActPersonSubsidiaryMessagesField, value) != true)) {
                    this.ActPersonSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("ActPersonSubsidiaryMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActReviewDealInvalidBankruptMessage[] ActReviewDealInvalidMessages {
            get {
                return this.ActReviewDealInvalidMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActReviewDealInvalidMessagesField, value) != true)) {
                    this.ActReviewDealInvalidMessagesField = value;
                    this.RaisePropertyChanged("ActReviewDealInvalidMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActReviewPersonDamagesBankruptMessage[] ActReviewPersonDamageMessages {
            get {
                return this.ActReviewPersonDamageMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActReviewPersonDamageMessagesField, value) != true)) {
                    this.ActReviewPersonDamageMessagesField = value;
                    this.RaisePropertyChanged("ActReviewPersonDamageMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActReviewPersonSubsidiaryBankruptMessage[] ActReviewPersonSubsidiaryMessages {
            get {
                return this.ActReviewPersonSubsidiaryMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActReviewPersonSubsidiaryMessagesField, value) != true)) {
                    this.ActReviewPersonSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("ActReviewPersonSubsidiaryMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public AnnulBankruptMessage[] AnnulMessages {
            get {
                return this.AnnulMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.AnnulMessagesField, value) != true)) {
                    this.AnnulMessagesField = value;
                    this.RaisePropertyChanged("AnnulMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public AppointAdministrationBankruptMessage[] AppointAdministrationMessages {
            get {
                return this.AppointAdministrationMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.AppointAdministrationMessagesField, value) != true)) {
                    this.AppointAdministrationMessagesField = value;
                    this.RaisePropertyChanged("AppointAdministrationMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public AssertReturningBankruptMessage[] AssertReturningMessages {
            get {
                return this.AssertReturningMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.AssertReturningMessagesField, value) != true)) {
                    this.AssertReturningMessagesField = value;
                    this.RaisePropertyChanged("AssertReturningMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public AuctionBankruptMessage[] AuctionMessages {
            get {
                return this.AuctionMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.AuctionMessagesField, value) != true)) {
                    this.AuctionMessagesField = value;
                    this.RaisePropertyChanged("AuctionMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public BankPaymentBankruptMessage[] BankPaymentBankruptMessages {
            get {
                return this.BankPaymentBankruptMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.BankPaymentBankruptMessagesField, value) != true)) {
                    this.BankPaymentBankruptMessagesField = value;
                    this.RaisePropertyChanged("BankPaymentBankruptMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public BeginExecutoryProcessBankruptMessage[] BeginExecutoryProcessMessages {
            get {
                return this.BeginExecutoryProcessMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.BeginExecutoryProcessMessagesField, value) != true)) {
                    this.BeginExecutoryProcessMessagesField = value;
                    this.RaisePropertyChanged("BeginExecutoryProcessMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public BuyingPropertyBankruptMessage[] BuyingPropertyMessages {
            get {
                return this.BuyingPropertyMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.BuyingPropertyMessagesField, value) != true)) {
                    this.BuyingPropertyMessagesField = value;
                    this.RaisePropertyChanged("BuyingPropertyMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ChangeAdministrationBankruptMessage[] ChangeAdministrationMessages {
            get {
                return this.ChangeAdministrationMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeAdministrationMessagesField, value) != true)) {
                    this.ChangeAdministrationMessagesField = value;
                    this.RaisePropertyChanged("ChangeAdministrationMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public CommitteeBankruptMessage[] CommitteeMessages {
            get {
                return this.CommitteeMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.CommitteeMessagesField, value) != true)) {
                    this.CommitteeMessagesField = value;
                    this.RaisePropertyChanged("CommitteeMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public CommitteeResultBankruptMessage[] CommitteeResultMessages {
            get {
                return this.CommitteeResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.CommitteeResultMessagesField, value) != true)) {
                    this.CommitteeResultMessagesField = value;
                    this.RaisePropertyChanged("CommitteeResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public CourtAssertAcceptanceBankruptMessage[] CourtAssertAcceptanceMessages {
            get {
                return this.CourtAssertAcceptanceMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.CourtAssertAcceptanceMessagesField, value) != true)) {
                    this.CourtAssertAcceptanceMessagesField = value;
                    this.RaisePropertyChanged("CourtAssertAcceptanceMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DealInvalidBankruptMessage[] DealInvalidMessages {
            get {
                return this.DealInvalidMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.DealInvalidMessagesField, value) != true)) {
                    this.DealInvalidMessagesField = value;
                    this.RaisePropertyChanged("DealInvalidMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DecisionBankruptMessage[] DecisionMessages {
            get {
                return this.DecisionMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.DecisionMessagesField, value) != true)) {
                    this.DecisionMessagesField = value;
                    this.RaisePropertyChanged("DecisionMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DeclarationPersonDamagesBankruptMessage[] DeclarationPersonDamageMessages {
            get {
                return this.DeclarationPersonDamageMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.DeclarationPersonDamageMessagesField, value) != true)) {
                    this.DeclarationPersonDamageMessagesField = value;
                    this.RaisePropertyChanged("DeclarationPersonDamageMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DeclarationPersonSubsidiaryBankruptMessage[] DeclarationPersonSubsidiaryMessages {
            get {
                return this.DeclarationPersonSubsidiaryMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.DeclarationPersonSubsidiaryMessagesField, value) != true)) {
                    this.DeclarationPersonSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("DeclarationPersonSubsidiaryMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DeliberateBankruptcyBankruptMessage[] DeliberateBankruptcyMessages {
            get {
                return this.DeliberateBankruptcyMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.DeliberateBankruptcyMessagesField, value) != true)) {
                    this.DeliberateBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("DeliberateBankruptcyMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DemandAnnouncementBankruptMessage[] DemandAnnouncementMessages {
            get {
                return this.DemandAnnouncementMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.DemandAnnouncementMessagesField, value) != true)) {
                    this.DemandAnnouncementMessagesField = value;
                    this.RaisePropertyChanged("DemandAnnouncementMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public FinancialStateInformationBankruptMessage[] FinancialStateInformationMessages {
            get {
                return this.FinancialStateInformationMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.FinancialStateInformationMessagesField, value) != true)) {
                    this.FinancialStateInformationMessagesField = value;
                    this.RaisePropertyChanged("FinancialStateInformationMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public IntentionCreditOrgBankruptMessage[] IntentionCreditOrgMessages {
            get {
                return this.IntentionCreditOrgMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.IntentionCreditOrgMessagesField, value) != true)) {
                    this.IntentionCreditOrgMessagesField = value;
                    this.RaisePropertyChanged("IntentionCreditOrgMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public LiabilitiesCreditOrgBankruptMessage[] LiabilitiesCreditOrgMessages {
            get {
                return this.LiabilitiesCreditOrgMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.LiabilitiesCreditOrgMessagesField, value) != true)) {
                    this.LiabilitiesCreditOrgMessagesField = value;
                    this.RaisePropertyChanged("LiabilitiesCreditOrgMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingBankruptMessage[] MeetingMessages {
            get {
                return this.MeetingMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingMessagesField, value) != true)) {
                    this.MeetingMessagesField = value;
                    this.RaisePropertyChanged("MeetingMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingResultBankruptMessage[] MeetingResultMessages {
            get {
                return this.MeetingResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingResultMessagesField, value) != true)) {
                    this.MeetingResultMessagesField = value;
                    this.RaisePropertyChanged("MeetingResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingWorkerBankruptMessage[] MeetingWorkerMessages {
            get {
                return this.MeetingWorkerMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingWorkerMessagesField, value) != true)) {
                    this.MeetingWorkerMessagesField = value;
                    this.RaisePropertyChanged("MeetingWorkerMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingWorkerResultBankruptMessage[] MeetingWorkerResultMessages {
            get {
                return this.MeetingWorkerResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingWorkerResultMessagesField, value) != true)) {
                    this.MeetingWorkerResultMessagesField = value;
                    this.RaisePropertyChanged("MeetingWorkerResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OtherBankruptMessage[] OtherMessages {
            get {
                return this.OtherMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.OtherMessagesField, value) != true)) {
                    this.OtherMessagesField = value;
                    this.RaisePropertyChanged("OtherMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Page {
            get {
                return this.PageField;
            }
            set {
                if ((this.PageField.Equals(value) != true)) {
                    this.PageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int PagesCount {
            get {
                return this.PagesCountField;
            }
            set {
                if ((this.PagesCountField.Equals(value) != true)) {
                    this.PagesCountField = value;
                    this.RaisePropertyChanged("PagesCount");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public PerformanceCreditOrgBankruptMessage[] PerformanceCreditOrgMessages {
            get {
                return this.PerformanceCreditOrgMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.PerformanceCreditOrgMessagesField, value) != true)) {
                    this.PerformanceCreditOrgMessagesField = value;
                    this.RaisePropertyChanged("PerformanceCreditOrgMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public PropertyEvaluationReportBankruptMessage[] PropertyEvaluationReportMessages {
            get {
                return this.PropertyEvaluationReportMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.PropertyEvaluationReportMessagesField, value) != true)) {
                    this.PropertyEvaluationReportMessagesField = value;
                    this.RaisePropertyChanged("PropertyEvaluationReportMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public PropertyInventoryResultBankruptMessage[] PropertyInventoryResultMessages {
            get {
                return this.PropertyInventoryResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.PropertyInventoryResultMessagesField, value) != true)) {
                    this.PropertyInventoryResultMessagesField = value;
                    this.RaisePropertyChanged("PropertyInventoryResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ReceivingCreditorDemandBankruptMessage[] ReceivingCreditorDemandMessages {
            get {
                return this.ReceivingCreditorDemandMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ReceivingCreditorDemandMessagesField, value) != true)) {
                    this.ReceivingCreditorDemandMessagesField = value;
                    this.RaisePropertyChanged("ReceivingCreditorDemandMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public SaleContractResultBankruptMessage[] SaleContractResultMessages {
            get {
                return this.SaleContractResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.SaleContractResultMessagesField, value) != true)) {
                    this.SaleContractResultMessagesField = value;
                    this.RaisePropertyChanged("SaleContractResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public SaleOrderPledgedPropertyBankruptMessage[] SaleOrderPledgedPropertyMessages {
            get {
                return this.SaleOrderPledgedPropertyMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.SaleOrderPledgedPropertyMessagesField, value) != true)) {
                    this.SaleOrderPledgedPropertyMessagesField = value;
                    this.RaisePropertyChanged("SaleOrderPledgedPropertyMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Size {
            get {
                return this.SizeField;
            }
            set {
                if ((this.SizeField.Equals(value) != true)) {
                    this.SizeField = value;
                    this.RaisePropertyChanged("Size");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public TerminationAdministrationBankruptMessage[] TerminationAdministrationMessages {
            get {
                return this.TerminationAdministrationMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TerminationAdministrationMessagesField, value) != true)) {
                    this.TerminationAdministrationMessagesField = value;
                    this.RaisePropertyChanged("TerminationAdministrationMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalCount {
            get {
                return this.TotalCountField;
            }
            set {
                if ((this.TotalCountField.Equals(value) != true)) {
                    this.TotalCountField = value;
                    this.RaisePropertyChanged("TotalCount");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public TradeResultBankruptMessage[] TradeResultMessages {
            get {
                return this.TradeResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TradeResultMessagesField, value) != true)) {
                    this.TradeResultMessagesField = value;
                    this.RaisePropertyChanged("TradeResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public TransferAssertsForImplementationBankruptMessage[] TransferAssertsForImplementationMessages {
            get {
                return this.TransferAssertsForImplementationMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TransferAssertsForImplementationMessagesField, value) != true)) {
                    this.TransferAssertsForImplementationMessagesField = value;
                    this.RaisePropertyChanged("TransferAssertsForImplementationMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ViewDraftRestructuringPlanBankruptMessage[] ViewDraftRestructuringPlanMessages {
            get {
                return this.ViewDraftRestructuringPlanMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ViewDraftRestructuringPlanMessagesField, value) != true)) {
                    this.ViewDraftRestructuringPlanMessagesField = value;
                    this.RaisePropertyChanged("ViewDraftRestructuringPlanMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ViewExecRestructuringPlanBankruptMessage[] ViewExecRestructuringPlanMessages {
            get {
                return this.ViewExecRestructuringPlanMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ViewExecRestructuringPlanMessagesField, value) != true)) {
                    this.ViewExecRestructuringPlanMessagesField = value;
                    this.RaisePropertyChanged("ViewExecRestructuringPlanMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=46)]
        public RebuttalBankruptMessage[] RebuttalMessages {
            get {
                return this.RebuttalMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.RebuttalMessagesField, value) != true)) {
                    this.RebuttalMessagesField = value;
                    this.RaisePropertyChanged("RebuttalMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=47)]
        public BankOpenAccountDebtorBankruptMessage[] BankOpenAccountDebtorMessages {
            get {
                return this.BankOpenAccountDebtorMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.BankOpenAccountDebtorMessagesField, value) != true)) {
                    this.BankOpenAccountDebtorMessagesField = value;
                    this.RaisePropertyChanged("BankOpenAccountDebtorMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=48)]
        public CancelAuctionTradeResultBankruptMessage[] CancelAuctionTradeResultMessages {
            get {
                return this.CancelAuctionTradeResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.CancelAuctionTradeResultMessagesField, value) != true)) {
                    this.CancelAuctionTradeResultMessagesField = value;
                    this.RaisePropertyChanged("CancelAuctionTradeResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=49)]
        public ChangeAuctionBankruptMessage[] ChangeAuctionMessages {
            get {
                return this.ChangeAuctionMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeAuctionMessagesField, value) != true)) {
                    this.ChangeAuctionMessagesField = value;
                    this.RaisePropertyChanged("ChangeAuctionMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=50)]
        public RightUnsoldAssetBankruptMessage[] RightUnsoldAssetMessages {
            get {
                return this.RightUnsoldAssetMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.RightUnsoldAssetMessagesField, value) != true)) {
                    this.RightUnsoldAssetMessagesField = value;
                    this.RaisePropertyChanged("RightUnsoldAssetMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=51)]
        public ProcedureGrantingIndemnityBankruptMessage[] ProcedureGrantingIndemnityMessages {
            get {
                return this.ProcedureGrantingIndemnityMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ProcedureGrantingIndemnityMessagesField, value) != true)) {
                    this.ProcedureGrantingIndemnityMessagesField = value;
                    this.RaisePropertyChanged("ProcedureGrantingIndemnityMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=52)]
        public CreditorChoiceRightSubsidiaryBankruptMessage[] CreditorChoiceRightSubsidiaryMessages {
            get {
                return this.CreditorChoiceRightSubsidiaryMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.CreditorChoiceRightSubsidiaryMessagesField, value) != true)) {
                    this.CreditorChoiceRightSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("CreditorChoiceRightSubsidiaryMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=53)]
        public AccessionDeclarationSubsidiaryBankruptMessage[] AccessionDeclarationSubsidiaryMessages {
            get {
                return this.AccessionDeclarationSubsidiaryMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.AccessionDeclarationSubsidiaryMessagesField, value) != true)) {
                    this.AccessionDeclarationSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("AccessionDeclarationSubsidiaryMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=54)]
        public OrderAndTimingCalculationsBankruptMessage[] OrderAndTimingCalculationsMessages {
            get {
                return this.OrderAndTimingCalculationsMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.OrderAndTimingCalculationsMessagesField, value) != true)) {
                    this.OrderAndTimingCalculationsMessagesField = value;
                    this.RaisePropertyChanged("OrderAndTimingCalculationsMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=55)]
        public InformationAboutBankruptcyBankruptMessage[] InformationAboutBankruptcyMessages {
            get {
                return this.InformationAboutBankruptcyMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.InformationAboutBankruptcyMessagesField, value) != true)) {
                    this.InformationAboutBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("InformationAboutBankruptcyMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=56)]
        public EstimatesAndUnsoldAssetsBankruptMessage[] EstimatesAndUnsoldAssetsMessages {
            get {
                return this.EstimatesAndUnsoldAssetsMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.EstimatesAndUnsoldAssetsMessagesField, value) != true)) {
                    this.EstimatesAndUnsoldAssetsMessagesField = value;
                    this.RaisePropertyChanged("EstimatesAndUnsoldAssetsMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=57)]
        public ExtensionAdministrationBankruptMessage[] ExtensionAdministrationMessages {
            get {
                return this.ExtensionAdministrationMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ExtensionAdministrationMessagesField, value) != true)) {
                    this.ExtensionAdministrationMessagesField = value;
                    this.RaisePropertyChanged("ExtensionAdministrationMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=58)]
        public StartSettlementBankruptMessage[] StartSettlementMessages {
            get {
                return this.StartSettlementMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.StartSettlementMessagesField, value) != true)) {
                    this.StartSettlementMessagesField = value;
                    this.RaisePropertyChanged("StartSettlementMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=59)]
        public ProcessInventoryDebtorBankruptMessage[] ProcessInventoryDebtorMessages {
            get {
                return this.ProcessInventoryDebtorMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ProcessInventoryDebtorMessagesField, value) != true)) {
                    this.ProcessInventoryDebtorMessagesField = value;
                    this.RaisePropertyChanged("ProcessInventoryDebtorMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=60)]
        public CancelDeliberateBankruptcyBankruptMessage[] CancelDeliberateBankruptcyMessages {
            get {
                return this.CancelDeliberateBankruptcyMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.CancelDeliberateBankruptcyMessagesField, value) != true)) {
                    this.CancelDeliberateBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("CancelDeliberateBankruptcyMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=61)]
        public ChangeDeliberateBankruptcyBankruptMessage[] ChangeDeliberateBankruptcyMessages {
            get {
                return this.ChangeDeliberateBankruptcyMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeDeliberateBankruptcyMessagesField, value) != true)) {
                    this.ChangeDeliberateBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("ChangeDeliberateBankruptcyMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=62)]
        public ActDealInvalid2BankruptMessage[] ActDealInvalid2Messages {
            get {
                return this.ActDealInvalid2MessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActDealInvalid2MessagesField, value) != true)) {
                    this.ActDealInvalid2MessagesField = value;
                    this.RaisePropertyChanged("ActDealInvalid2Messages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=63)]
        public ActReviewDealInvalid2BankruptMessage[] ActReviewDealInvalid2Messages {
            get {
                return this.ActReviewDealInvalid2MessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ActReviewDealInvalid2MessagesField, value) != true)) {
                    this.ActReviewDealInvalid2MessagesField = value;
                    this.RaisePropertyChanged("ActReviewDealInvalid2Messages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=64)]
        public ChangeSaleContractResultBankruptMessage[] ChangeSaleContractResultMessages {
            get {
                return this.ChangeSaleContractResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeSaleContractResultMessagesField, value) != true)) {
                    this.ChangeSaleContractResultMessagesField = value;
                    this.RaisePropertyChanged("ChangeSaleContractResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=65)]
        public EstimatesCurrentExpensesBankruptMessage[] EstimatesCurrentExpensesMessages {
            get {
                return this.EstimatesCurrentExpensesMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.EstimatesCurrentExpensesMessagesField, value) != true)) {
                    this.EstimatesCurrentExpensesMessagesField = value;
                    this.RaisePropertyChanged("EstimatesCurrentExpensesMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=66)]
        public ImpendingTransferAssetsBankruptMessage[] ImpendingTransferAssetsMessages {
            get {
                return this.ImpendingTransferAssetsMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ImpendingTransferAssetsMessagesField, value) != true)) {
                    this.ImpendingTransferAssetsMessagesField = value;
                    this.RaisePropertyChanged("ImpendingTransferAssetsMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=67)]
        public MeetingPartBuildResultBankruptMessage[] MeetingPartBuildResultMessages {
            get {
                return this.MeetingPartBuildResultMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingPartBuildResultMessagesField, value) != true)) {
                    this.MeetingPartBuildResultMessagesField = value;
                    this.RaisePropertyChanged("MeetingPartBuildResultMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=68)]
        public MeetingParticipantsBuildingBankruptMessage[] MeetingParticipantsBuildingMessages {
            get {
                return this.MeetingParticipantsBuildingMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingParticipantsBuildingMessagesField, value) != true)) {
                    this.MeetingParticipantsBuildingMessagesField = value;
                    this.RaisePropertyChanged("MeetingParticipantsBuildingMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=69)]
        public PartBuildMonetaryClaimBankruptMessage[] PartBuildMonetaryClaimMessages {
            get {
                return this.PartBuildMonetaryClaimMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.PartBuildMonetaryClaimMessagesField, value) != true)) {
                    this.PartBuildMonetaryClaimMessagesField = value;
                    this.RaisePropertyChanged("PartBuildMonetaryClaimMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=70)]
        public ReducingSizeShareCapitalBankruptMessage[] ReducingSizeShareCapitalMessages {
            get {
                return this.ReducingSizeShareCapitalMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.ReducingSizeShareCapitalMessagesField, value) != true)) {
                    this.ReducingSizeShareCapitalMessagesField = value;
                    this.RaisePropertyChanged("ReducingSizeShareCapitalMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=71)]
        public RemainingAssetsAndRightBankruptMessage[] RemainingAssetsAndRightMessages {
            get {
                return this.RemainingAssetsAndRightMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.RemainingAssetsAndRightMessagesField, value) != true)) {
                    this.RemainingAssetsAndRightMessagesField = value;
                    this.RaisePropertyChanged("RemainingAssetsAndRightMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=72)]
        public SaleContractResult2BankruptMessage[] SaleContractResult2Messages {
            get {
                return this.SaleContractResult2MessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.SaleContractResult2MessagesField, value) != true)) {
                    this.SaleContractResult2MessagesField = value;
                    this.RaisePropertyChanged("SaleContractResult2Messages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=73)]
        public SelectionPurchaserAssetsBankruptMessage[] SelectionPurchaserAssetsMessages {
            get {
                return this.SelectionPurchaserAssetsMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.SelectionPurchaserAssetsMessagesField, value) != true)) {
                    this.SelectionPurchaserAssetsMessagesField = value;
                    this.RaisePropertyChanged("SelectionPurchaserAssetsMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=74)]
        public TransferAssetsBankruptMessage[] TransferAssetsMessages {
            get {
                return this.TransferAssetsMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TransferAssetsMessagesField, value) != true)) {
                    this.TransferAssetsMessagesField = value;
                    this.RaisePropertyChanged("TransferAssetsMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=75)]
        public TransferInsurancePortfolioBankruptMessage[] TransferInsurancePortfolioMessages {
            get {
                return this.TransferInsurancePortfolioMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TransferInsurancePortfolioMessagesField, value) != true)) {
                    this.TransferInsurancePortfolioMessagesField = value;
                    this.RaisePropertyChanged("TransferInsurancePortfolioMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=76)]
        public TransferOwnershipRealEstateBankruptMessage[] TransferOwnershipRealEstateMessages {
            get {
                return this.TransferOwnershipRealEstateMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TransferOwnershipRealEstateMessagesField, value) != true)) {
                    this.TransferOwnershipRealEstateMessagesField = value;
                    this.RaisePropertyChanged("TransferOwnershipRealEstateMessages");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=77)]
        public TransferResponsibilitiesFundBankruptMessage[] TransferResponsibilitiesFundMessages {
            get {
                return this.TransferResponsibilitiesFundMessagesField;
            }
            set {
                if ((object.ReferenceEquals(this.TransferResponsibilitiesFundMessagesField, value) != true)) {
                    this.TransferResponsibilitiesFundMessagesField = value;
                    this.RaisePropertyChanged("TransferResponsibilitiesFundMessages");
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
}
