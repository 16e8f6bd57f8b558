using System;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
    [Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "BankruptMessagesResponse", Namespace = "")]
    public class BankruptMessagesResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActDealInvalidBankruptMessage[] actDealInvalidMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActPersonDamagesBankruptMessage[] actPersonDamageMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActPersonSubsidiaryBankruptMessage[] actPersonSubsidiaryMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewDealInvalidBankruptMessage[] actReviewDealInvalidMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewPersonDamagesBankruptMessage[] actReviewPersonDamageMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ActReviewPersonSubsidiaryBankruptMessage[] actReviewPersonSubsidiaryMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AnnulBankruptMessage[] annulMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AppointAdministrationBankruptMessage[] appointAdministrationMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AssertReturningBankruptMessage[] assertReturningMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AuctionBankruptMessage[] auctionMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BankPaymentBankruptMessage[] bankPaymentBankruptMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BeginExecutoryProcessBankruptMessage[] beginExecutoryProcessMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BuyingPropertyBankruptMessage[] buyingPropertyMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ChangeAdministrationBankruptMessage[] changeAdministrationMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CommitteeBankruptMessage[] committeeMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CommitteeResultBankruptMessage[] committeeResultMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private CourtAssertAcceptanceBankruptMessage[] courtAssertAcceptanceMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DealInvalidBankruptMessage[] dealInvalidMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DecisionBankruptMessage[] decisionMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeclarationPersonDamagesBankruptMessage[] declarationPersonDamageMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeclarationPersonSubsidiaryBankruptMessage[] declarationPersonSubsidiaryMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeliberateBankruptcyBankruptMessage[] deliberateBankruptcyMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DemandAnnouncementBankruptMessage[] demandAnnouncementMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private FinancialStateInformationBankruptMessage[] financialStateInformationMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private IntentionCreditOrgBankruptMessage[] intentionCreditOrgMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private LiabilitiesCreditOrgBankruptMessage[] liabilitiesCreditOrgMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingBankruptMessage[] meetingMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingResultBankruptMessage[] meetingResultMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingWorkerBankruptMessage[] meetingWorkerMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MeetingWorkerResultBankruptMessage[] meetingWorkerResultMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OtherBankruptMessage[] otherMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int pageField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int pagesCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PerformanceCreditOrgBankruptMessage[] performanceCreditOrgMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PropertyEvaluationReportBankruptMessage[] propertyEvaluationReportMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PropertyInventoryResultBankruptMessage[] propertyInventoryResultMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ReceivingCreditorDemandBankruptMessage[] receivingCreditorDemandMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SaleContractResultBankruptMessage[] saleContractResultMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private SaleOrderPledgedPropertyBankruptMessage[] saleOrderPledgedPropertyMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int sizeField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TerminationAdministrationBankruptMessage[] terminationAdministrationMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long totalCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TradeResultBankruptMessage[] tradeResultMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TransferAssertsForImplementationBankruptMessage[] transferAssertsForImplementationMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ViewDraftRestructuringPlanBankruptMessage[] viewDraftRestructuringPlanMessagesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ViewExecRestructuringPlanBankruptMessage[] viewExecRestructuringPlanMessagesField;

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

        [global::System.ComponentModel.Browsable(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActDealInvalidBankruptMessage[] ActDealInvalidMessages
        {
            get
            {
                return this.actDealInvalidMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.actDealInvalidMessagesField, value) != true))
                {
                    this.actDealInvalidMessagesField = value;
                    this.RaisePropertyChanged("ActDealInvalidMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActPersonDamagesBankruptMessage[] ActPersonDamageMessages
        {
            get
            {
                return this.actPersonDamageMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.actPersonDamageMessagesField, value) != true))
                {
                    this.actPersonDamageMessagesField = value;
                    this.RaisePropertyChanged("ActPersonDamageMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActPersonSubsidiaryBankruptMessage[] ActPersonSubsidiaryMessages
        {
            get
            {
                return this.actPersonSubsidiaryMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.actPersonSubsidiaryMessagesField, value) != true))
                {
                    this.actPersonSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("ActPersonSubsidiaryMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActReviewDealInvalidBankruptMessage[] ActReviewDealInvalidMessages
        {
            get
            {
                return this.actReviewDealInvalidMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.actReviewDealInvalidMessagesField, value) != true))
                {
                    this.actReviewDealInvalidMessagesField = value;
                    this.RaisePropertyChanged("ActReviewDealInvalidMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActReviewPersonDamagesBankruptMessage[] ActReviewPersonDamageMessages
        {
            get
            {
                return this.actReviewPersonDamageMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.actReviewPersonDamageMessagesField, value) != true))
                {
                    this.actReviewPersonDamageMessagesField = value;
                    this.RaisePropertyChanged("ActReviewPersonDamageMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ActReviewPersonSubsidiaryBankruptMessage[] ActReviewPersonSubsidiaryMessages
        {
            get
            {
                return this.actReviewPersonSubsidiaryMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.actReviewPersonSubsidiaryMessagesField, value) != true))
                {
                    this.actReviewPersonSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("ActReviewPersonSubsidiaryMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public AnnulBankruptMessage[] AnnulMessages
        {
            get
            {
                return this.annulMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.annulMessagesField, value) != true))
                {
                    this.annulMessagesField = value;
                    this.RaisePropertyChanged("AnnulMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public AppointAdministrationBankruptMessage[] AppointAdministrationMessages
        {
            get
            {
                return this.appointAdministrationMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.appointAdministrationMessagesField, value) != true))
                {
                    this.appointAdministrationMessagesField = value;
                    this.RaisePropertyChanged("AppointAdministrationMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public AssertReturningBankruptMessage[] AssertReturningMessages
        {
            get
            {
                return this.assertReturningMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.assertReturningMessagesField, value) != true))
                {
                    this.assertReturningMessagesField = value;
                    this.RaisePropertyChanged("AssertReturningMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public AuctionBankruptMessage[] AuctionMessages
        {
            get
            {
                return this.auctionMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.auctionMessagesField, value) != true))
                {
                    this.auctionMessagesField = value;
                    this.RaisePropertyChanged("AuctionMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public BankPaymentBankruptMessage[] BankPaymentBankruptMessages
        {
            get
            {
                return this.bankPaymentBankruptMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.bankPaymentBankruptMessagesField, value) != true))
                {
                    this.bankPaymentBankruptMessagesField = value;
                    this.RaisePropertyChanged("BankPaymentBankruptMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public BeginExecutoryProcessBankruptMessage[] BeginExecutoryProcessMessages
        {
            get
            {
                return this.beginExecutoryProcessMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.beginExecutoryProcessMessagesField, value) != true))
                {
                    this.beginExecutoryProcessMessagesField = value;
                    this.RaisePropertyChanged("BeginExecutoryProcessMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public BuyingPropertyBankruptMessage[] BuyingPropertyMessages
        {
            get
            {
                return this.buyingPropertyMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.buyingPropertyMessagesField, value) != true))
                {
                    this.buyingPropertyMessagesField = value;
                    this.RaisePropertyChanged("BuyingPropertyMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ChangeAdministrationBankruptMessage[] ChangeAdministrationMessages
        {
            get
            {
                return this.changeAdministrationMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.changeAdministrationMessagesField, value) != true))
                {
                    this.changeAdministrationMessagesField = value;
                    this.RaisePropertyChanged("ChangeAdministrationMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public CommitteeBankruptMessage[] CommitteeMessages
        {
            get
            {
                return this.committeeMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.committeeMessagesField, value) != true))
                {
                    this.committeeMessagesField = value;
                    this.RaisePropertyChanged("CommitteeMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public CommitteeResultBankruptMessage[] CommitteeResultMessages
        {
            get
            {
                return this.committeeResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.committeeResultMessagesField, value) != true))
                {
                    this.committeeResultMessagesField = value;
                    this.RaisePropertyChanged("CommitteeResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public CourtAssertAcceptanceBankruptMessage[] CourtAssertAcceptanceMessages
        {
            get
            {
                return this.courtAssertAcceptanceMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.courtAssertAcceptanceMessagesField, value) != true))
                {
                    this.courtAssertAcceptanceMessagesField = value;
                    this.RaisePropertyChanged("CourtAssertAcceptanceMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public DealInvalidBankruptMessage[] DealInvalidMessages
        {
            get
            {
                return this.dealInvalidMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.dealInvalidMessagesField, value) != true))
                {
                    this.dealInvalidMessagesField = value;
                    this.RaisePropertyChanged("DealInvalidMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public DecisionBankruptMessage[] DecisionMessages
        {
            get
            {
                return this.decisionMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.decisionMessagesField, value) != true))
                {
                    this.decisionMessagesField = value;
                    this.RaisePropertyChanged("DecisionMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public DeclarationPersonDamagesBankruptMessage[] DeclarationPersonDamageMessages
        {
            get
            {
                return this.declarationPersonDamageMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.declarationPersonDamageMessagesField, value) != true))
                {
                    this.declarationPersonDamageMessagesField = value;
                    this.RaisePropertyChanged("DeclarationPersonDamageMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public DeclarationPersonSubsidiaryBankruptMessage[] DeclarationPersonSubsidiaryMessages
        {
            get
            {
                return this.declarationPersonSubsidiaryMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.declarationPersonSubsidiaryMessagesField, value) != true))
                {
                    this.declarationPersonSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("DeclarationPersonSubsidiaryMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public DeliberateBankruptcyBankruptMessage[] DeliberateBankruptcyMessages
        {
            get
            {
                return this.deliberateBankruptcyMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.deliberateBankruptcyMessagesField, value) != true))
                {
                    this.deliberateBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("DeliberateBankruptcyMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public DemandAnnouncementBankruptMessage[] DemandAnnouncementMessages
        {
            get
            {
                return this.demandAnnouncementMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.demandAnnouncementMessagesField, value) != true))
                {
                    this.demandAnnouncementMessagesField = value;
                    this.RaisePropertyChanged("DemandAnnouncementMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public FinancialStateInformationBankruptMessage[] FinancialStateInformationMessages
        {
            get
            {
                return this.financialStateInformationMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.financialStateInformationMessagesField, value) != true))
                {
                    this.financialStateInformationMessagesField = value;
                    this.RaisePropertyChanged("FinancialStateInformationMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public IntentionCreditOrgBankruptMessage[] IntentionCreditOrgMessages
        {
            get
            {
                return this.intentionCreditOrgMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.intentionCreditOrgMessagesField, value) != true))
                {
                    this.intentionCreditOrgMessagesField = value;
                    this.RaisePropertyChanged("IntentionCreditOrgMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public LiabilitiesCreditOrgBankruptMessage[] LiabilitiesCreditOrgMessages
        {
            get
            {
                return this.liabilitiesCreditOrgMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.liabilitiesCreditOrgMessagesField, value) != true))
                {
                    this.liabilitiesCreditOrgMessagesField = value;
                    this.RaisePropertyChanged("LiabilitiesCreditOrgMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingBankruptMessage[] MeetingMessages
        {
            get
            {
                return this.meetingMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.meetingMessagesField, value) != true))
                {
                    this.meetingMessagesField = value;
                    this.RaisePropertyChanged("MeetingMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingResultBankruptMessage[] MeetingResultMessages
        {
            get
            {
                return this.meetingResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.meetingResultMessagesField, value) != true))
                {
                    this.meetingResultMessagesField = value;
                    this.RaisePropertyChanged("MeetingResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingWorkerBankruptMessage[] MeetingWorkerMessages
        {
            get
            {
                return this.meetingWorkerMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.meetingWorkerMessagesField, value) != true))
                {
                    this.meetingWorkerMessagesField = value;
                    this.RaisePropertyChanged("MeetingWorkerMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MeetingWorkerResultBankruptMessage[] MeetingWorkerResultMessages
        {
            get
            {
                return this.meetingWorkerResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.meetingWorkerResultMessagesField, value) != true))
                {
                    this.meetingWorkerResultMessagesField = value;
                    this.RaisePropertyChanged("MeetingWorkerResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public OtherBankruptMessage[] OtherMessages
        {
            get
            {
                return this.otherMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.otherMessagesField, value) != true))
                {
                    this.otherMessagesField = value;
                    this.RaisePropertyChanged("OtherMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Page
        {
            get
            {
                return this.pageField;
            }
            set
            {
                if ((this.pageField.Equals(value) != true))
                {
                    this.pageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int PagesCount
        {
            get
            {
                return this.pagesCountField;
            }
            set
            {
                if ((this.pagesCountField.Equals(value) != true))
                {
                    this.pagesCountField = value;
                    this.RaisePropertyChanged("PagesCount");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public PerformanceCreditOrgBankruptMessage[] PerformanceCreditOrgMessages
        {
            get
            {
                return this.performanceCreditOrgMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.performanceCreditOrgMessagesField, value) != true))
                {
                    this.performanceCreditOrgMessagesField = value;
                    this.RaisePropertyChanged("PerformanceCreditOrgMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public PropertyEvaluationReportBankruptMessage[] PropertyEvaluationReportMessages
        {
            get
            {
                return this.propertyEvaluationReportMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.propertyEvaluationReportMessagesField, value) != true))
                {
                    this.propertyEvaluationReportMessagesField = value;
                    this.RaisePropertyChanged("PropertyEvaluationReportMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public PropertyInventoryResultBankruptMessage[] PropertyInventoryResultMessages
        {
            get
            {
                return this.propertyInventoryResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.propertyInventoryResultMessagesField, value) != true))
                {
                    this.propertyInventoryResultMessagesField = value;
                    this.RaisePropertyChanged("PropertyInventoryResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ReceivingCreditorDemandBankruptMessage[] ReceivingCreditorDemandMessages
        {
            get
            {
                return this.receivingCreditorDemandMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.receivingCreditorDemandMessagesField, value) != true))
                {
                    this.receivingCreditorDemandMessagesField = value;
                    this.RaisePropertyChanged("ReceivingCreditorDemandMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public SaleContractResultBankruptMessage[] SaleContractResultMessages
        {
            get
            {
                return this.saleContractResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.saleContractResultMessagesField, value) != true))
                {
                    this.saleContractResultMessagesField = value;
                    this.RaisePropertyChanged("SaleContractResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public SaleOrderPledgedPropertyBankruptMessage[] SaleOrderPledgedPropertyMessages
        {
            get
            {
                return this.saleOrderPledgedPropertyMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.saleOrderPledgedPropertyMessagesField, value) != true))
                {
                    this.saleOrderPledgedPropertyMessagesField = value;
                    this.RaisePropertyChanged("SaleOrderPledgedPropertyMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Size
        {
            get
            {
                return this.sizeField;
            }
            set
            {
                if ((this.sizeField.Equals(value) != true))
                {
                    this.sizeField = value;
                    this.RaisePropertyChanged("Size");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public TerminationAdministrationBankruptMessage[] TerminationAdministrationMessages
        {
            get
            {
                return this.terminationAdministrationMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.terminationAdministrationMessagesField, value) != true))
                {
                    this.terminationAdministrationMessagesField = value;
                    this.RaisePropertyChanged("TerminationAdministrationMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalCount
        {
            get
            {
                return this.totalCountField;
            }
            set
            {
                if ((this.totalCountField.Equals(value) != true))
                {
                    this.totalCountField = value;
                    this.RaisePropertyChanged("TotalCount");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public TradeResultBankruptMessage[] TradeResultMessages
        {
            get
            {
                return this.tradeResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.tradeResultMessagesField, value) != true))
                {
                    this.tradeResultMessagesField = value;
                    this.RaisePropertyChanged("TradeResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public TransferAssertsForImplementationBankruptMessage[] TransferAssertsForImplementationMessages
        {
            get
            {
                return this.transferAssertsForImplementationMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.transferAssertsForImplementationMessagesField, value) != true))
                {
                    this.transferAssertsForImplementationMessagesField = value;
                    this.RaisePropertyChanged("TransferAssertsForImplementationMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ViewDraftRestructuringPlanBankruptMessage[] ViewDraftRestructuringPlanMessages
        {
            get
            {
                return this.viewDraftRestructuringPlanMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.viewDraftRestructuringPlanMessagesField, value) != true))
                {
                    this.viewDraftRestructuringPlanMessagesField = value;
                    this.RaisePropertyChanged("ViewDraftRestructuringPlanMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ViewExecRestructuringPlanBankruptMessage[] ViewExecRestructuringPlanMessages
        {
            get
            {
                return this.viewExecRestructuringPlanMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.viewExecRestructuringPlanMessagesField, value) != true))
                {
                    this.viewExecRestructuringPlanMessagesField = value;
                    this.RaisePropertyChanged("ViewExecRestructuringPlanMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 46)]
        public RebuttalBankruptMessage[] RebuttalMessages
        {
            get
            {
                return this.RebuttalMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.RebuttalMessagesField, value) != true))
                {
                    this.RebuttalMessagesField = value;
                    this.RaisePropertyChanged("RebuttalMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 47)]
        public BankOpenAccountDebtorBankruptMessage[] BankOpenAccountDebtorMessages
        {
            get
            {
                return this.BankOpenAccountDebtorMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.BankOpenAccountDebtorMessagesField, value) != true))
                {
                    this.BankOpenAccountDebtorMessagesField = value;
                    this.RaisePropertyChanged("BankOpenAccountDebtorMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 48)]
        public CancelAuctionTradeResultBankruptMessage[] CancelAuctionTradeResultMessages
        {
            get
            {
                return this.CancelAuctionTradeResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.CancelAuctionTradeResultMessagesField, value) != true))
                {
                    this.CancelAuctionTradeResultMessagesField = value;
                    this.RaisePropertyChanged("CancelAuctionTradeResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 49)]
        public ChangeAuctionBankruptMessage[] ChangeAuctionMessages
        {
            get
            {
                return this.ChangeAuctionMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ChangeAuctionMessagesField, value) != true))
                {
                    this.ChangeAuctionMessagesField = value;
                    this.RaisePropertyChanged("ChangeAuctionMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 50)]
        public RightUnsoldAssetBankruptMessage[] RightUnsoldAssetMessages
        {
            get
            {
                return this.RightUnsoldAssetMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.RightUnsoldAssetMessagesField, value) != true))
                {
                    this.RightUnsoldAssetMessagesField = value;
                    this.RaisePropertyChanged("RightUnsoldAssetMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 51)]
        public ProcedureGrantingIndemnityBankruptMessage[] ProcedureGrantingIndemnityMessages
        {
            get
            {
                return this.ProcedureGrantingIndemnityMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ProcedureGrantingIndemnityMessagesField, value) != true))
                {
                    this.ProcedureGrantingIndemnityMessagesField = value;
                    this.RaisePropertyChanged("ProcedureGrantingIndemnityMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 52)]
        public CreditorChoiceRightSubsidiaryBankruptMessage[] CreditorChoiceRightSubsidiaryMessages
        {
            get
            {
                return this.CreditorChoiceRightSubsidiaryMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.CreditorChoiceRightSubsidiaryMessagesField, value) != true))
                {
                    this.CreditorChoiceRightSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("CreditorChoiceRightSubsidiaryMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 53)]
        public AccessionDeclarationSubsidiaryBankruptMessage[] AccessionDeclarationSubsidiaryMessages
        {
            get
            {
                return this.AccessionDeclarationSubsidiaryMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.AccessionDeclarationSubsidiaryMessagesField, value) != true))
                {
                    this.AccessionDeclarationSubsidiaryMessagesField = value;
                    this.RaisePropertyChanged("AccessionDeclarationSubsidiaryMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 54)]
        public OrderAndTimingCalculationsBankruptMessage[] OrderAndTimingCalculationsMessages
        {
            get
            {
                return this.OrderAndTimingCalculationsMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.OrderAndTimingCalculationsMessagesField, value) != true))
                {
                    this.OrderAndTimingCalculationsMessagesField = value;
                    this.RaisePropertyChanged("OrderAndTimingCalculationsMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 55)]
        public InformationAboutBankruptcyBankruptMessage[] InformationAboutBankruptcyMessages
        {
            get
            {
                return this.InformationAboutBankruptcyMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.InformationAboutBankruptcyMessagesField, value) != true))
                {
                    this.InformationAboutBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("InformationAboutBankruptcyMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 56)]
        public EstimatesAndUnsoldAssetsBankruptMessage[] EstimatesAndUnsoldAssetsMessages
        {
            get
            {
                return this.EstimatesAndUnsoldAssetsMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.EstimatesAndUnsoldAssetsMessagesField, value) != true))
                {
                    this.EstimatesAndUnsoldAssetsMessagesField = value;
                    this.RaisePropertyChanged("EstimatesAndUnsoldAssetsMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 57)]
        public ExtensionAdministrationBankruptMessage[] ExtensionAdministrationMessages
        {
            get
            {
                return this.ExtensionAdministrationMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ExtensionAdministrationMessagesField, value) != true))
                {
                    this.ExtensionAdministrationMessagesField = value;
                    this.RaisePropertyChanged("ExtensionAdministrationMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 58)]
        public StartSettlementBankruptMessage[] StartSettlementMessages
        {
            get
            {
                return this.StartSettlementMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.StartSettlementMessagesField, value) != true))
                {
                    this.StartSettlementMessagesField = value;
                    this.RaisePropertyChanged("StartSettlementMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 59)]
        public ProcessInventoryDebtorBankruptMessage[] ProcessInventoryDebtorMessages
        {
            get
            {
                return this.ProcessInventoryDebtorMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ProcessInventoryDebtorMessagesField, value) != true))
                {
                    this.ProcessInventoryDebtorMessagesField = value;
                    this.RaisePropertyChanged("ProcessInventoryDebtorMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 60)]
        public CancelDeliberateBankruptcyBankruptMessage[] CancelDeliberateBankruptcyMessages
        {
            get
            {
                return this.CancelDeliberateBankruptcyMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.CancelDeliberateBankruptcyMessagesField, value) != true))
                {
                    this.CancelDeliberateBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("CancelDeliberateBankruptcyMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 61)]
        public ChangeDeliberateBankruptcyBankruptMessage[] ChangeDeliberateBankruptcyMessages
        {
            get
            {
                return this.ChangeDeliberateBankruptcyMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ChangeDeliberateBankruptcyMessagesField, value) != true))
                {
                    this.ChangeDeliberateBankruptcyMessagesField = value;
                    this.RaisePropertyChanged("ChangeDeliberateBankruptcyMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 62)]
        public ActDealInvalid2BankruptMessage[] ActDealInvalid2Messages
        {
            get
            {
                return this.ActDealInvalid2MessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ActDealInvalid2MessagesField, value) != true))
                {
                    this.ActDealInvalid2MessagesField = value;
                    this.RaisePropertyChanged("ActDealInvalid2Messages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 63)]
        public ActReviewDealInvalid2BankruptMessage[] ActReviewDealInvalid2Messages
        {
            get
            {
                return this.ActReviewDealInvalid2MessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ActReviewDealInvalid2MessagesField, value) != true))
                {
                    this.ActReviewDealInvalid2MessagesField = value;
                    this.RaisePropertyChanged("ActReviewDealInvalid2Messages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 64)]
        public ChangeSaleContractResultBankruptMessage[] ChangeSaleContractResultMessages
        {
            get
            {
                return this.ChangeSaleContractResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ChangeSaleContractResultMessagesField, value) != true))
                {
                    this.ChangeSaleContractResultMessagesField = value;
                    this.RaisePropertyChanged("ChangeSaleContractResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 65)]
        public EstimatesCurrentExpensesBankruptMessage[] EstimatesCurrentExpensesMessages
        {
            get
            {
                return this.EstimatesCurrentExpensesMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.EstimatesCurrentExpensesMessagesField, value) != true))
                {
                    this.EstimatesCurrentExpensesMessagesField = value;
                    this.RaisePropertyChanged("EstimatesCurrentExpensesMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 66)]
        public ImpendingTransferAssetsBankruptMessage[] ImpendingTransferAssetsMessages
        {
            get
            {
                return this.ImpendingTransferAssetsMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ImpendingTransferAssetsMessagesField, value) != true))
                {
                    this.ImpendingTransferAssetsMessagesField = value;
                    this.RaisePropertyChanged("ImpendingTransferAssetsMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 67)]
        public MeetingPartBuildResultBankruptMessage[] MeetingPartBuildResultMessages
        {
            get
            {
                return this.MeetingPartBuildResultMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.MeetingPartBuildResultMessagesField, value) != true))
                {
                    this.MeetingPartBuildResultMessagesField = value;
                    this.RaisePropertyChanged("MeetingPartBuildResultMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 68)]
        public MeetingParticipantsBuildingBankruptMessage[] MeetingParticipantsBuildingMessages
        {
            get
            {
                return this.MeetingParticipantsBuildingMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.MeetingParticipantsBuildingMessagesField, value) != true))
                {
                    this.MeetingParticipantsBuildingMessagesField = value;
                    this.RaisePropertyChanged("MeetingParticipantsBuildingMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 69)]
        public PartBuildMonetaryClaimBankruptMessage[] PartBuildMonetaryClaimMessages
        {
            get
            {
                return this.PartBuildMonetaryClaimMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.PartBuildMonetaryClaimMessagesField, value) != true))
                {
                    this.PartBuildMonetaryClaimMessagesField = value;
                    this.RaisePropertyChanged("PartBuildMonetaryClaimMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 70)]
        public ReducingSizeShareCapitalBankruptMessage[] ReducingSizeShareCapitalMessages
        {
            get
            {
                return this.ReducingSizeShareCapitalMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ReducingSizeShareCapitalMessagesField, value) != true))
                {
                    this.ReducingSizeShareCapitalMessagesField = value;
                    this.RaisePropertyChanged("ReducingSizeShareCapitalMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 71)]
        public RemainingAssetsAndRightBankruptMessage[] RemainingAssetsAndRightMessages
        {
            get
            {
                return this.RemainingAssetsAndRightMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.RemainingAssetsAndRightMessagesField, value) != true))
                {
                    this.RemainingAssetsAndRightMessagesField = value;
                    this.RaisePropertyChanged("RemainingAssetsAndRightMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 72)]
        public SaleContractResult2BankruptMessage[] SaleContractResult2Messages
        {
            get
            {
                return this.SaleContractResult2MessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.SaleContractResult2MessagesField, value) != true))
                {
                    this.SaleContractResult2MessagesField = value;
                    this.RaisePropertyChanged("SaleContractResult2Messages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 73)]
        public SelectionPurchaserAssetsBankruptMessage[] SelectionPurchaserAssetsMessages
        {
            get
            {
                return this.SelectionPurchaserAssetsMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.SelectionPurchaserAssetsMessagesField, value) != true))
                {
                    this.SelectionPurchaserAssetsMessagesField = value;
                    this.RaisePropertyChanged("SelectionPurchaserAssetsMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 74)]
        public TransferAssetsBankruptMessage[] TransferAssetsMessages
        {
            get
            {
                return this.TransferAssetsMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.TransferAssetsMessagesField, value) != true))
                {
                    this.TransferAssetsMessagesField = value;
                    this.RaisePropertyChanged("TransferAssetsMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 75)]
        public TransferInsurancePortfolioBankruptMessage[] TransferInsurancePortfolioMessages
        {
            get
            {
                return this.TransferInsurancePortfolioMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.TransferInsurancePortfolioMessagesField, value) != true))
                {
                    this.TransferInsurancePortfolioMessagesField = value;
                    this.RaisePropertyChanged("TransferInsurancePortfolioMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 76)]
        public TransferOwnershipRealEstateBankruptMessage[] TransferOwnershipRealEstateMessages
        {
            get
            {
                return this.TransferOwnershipRealEstateMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.TransferOwnershipRealEstateMessagesField, value) != true))
                {
                    this.TransferOwnershipRealEstateMessagesField = value;
                    this.RaisePropertyChanged("TransferOwnershipRealEstateMessages");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order = 77)]
        public TransferResponsibilitiesFundBankruptMessage[] TransferResponsibilitiesFundMessages
        {
            get
            {
                return this.TransferResponsibilitiesFundMessagesField;
            }
            set
            {
                if ((object.ReferenceEquals(this.TransferResponsibilitiesFundMessagesField, value) != true))
                {
                    this.TransferResponsibilitiesFundMessagesField = value;
                    this.RaisePropertyChanged("TransferResponsibilitiesFundMessages");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
