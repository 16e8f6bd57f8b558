namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DeliberateBankruptcyBankruptMessage", Namespace="")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OBVEVO.CaseBook.CaseBook.ChangeDeliberateBankruptcyBankruptMessage))]
    public class DeliberateBankruptcyBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DeliberateBankruptcySigns DeliberateBankruptcySignsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DeliberateSignsNotSearchedReasonField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private FakeBankruptcySigns FakeBankruptcySignsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FakeSignsNotSearchedReasonField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.DeliberateBankruptcySigns DeliberateBankruptcySigns {
            get {
                return this.DeliberateBankruptcySignsField;
            }
            set {
                if ((this.DeliberateBankruptcySignsField.Equals(value) != true)) {
                    this.DeliberateBankruptcySignsField = value;
                    this.RaisePropertyChanged("DeliberateBankruptcySigns");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DeliberateSignsNotSearchedReason {
            get {
                return this.DeliberateSignsNotSearchedReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.DeliberateSignsNotSearchedReasonField, value) != true)) {
                    this.DeliberateSignsNotSearchedReasonField = value;
                    this.RaisePropertyChanged("DeliberateSignsNotSearchedReason");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.FakeBankruptcySigns FakeBankruptcySigns {
            get {
                return this.FakeBankruptcySignsField;
            }
            set {
                if ((this.FakeBankruptcySignsField.Equals(value) != true)) {
                    this.FakeBankruptcySignsField = value;
                    this.RaisePropertyChanged("FakeBankruptcySigns");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FakeSignsNotSearchedReason {
            get {
                return this.FakeSignsNotSearchedReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.FakeSignsNotSearchedReasonField, value) != true)) {
                    this.FakeSignsNotSearchedReasonField = value;
                    this.RaisePropertyChanged("FakeSignsNotSearchedReason");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingBankruptMessage", Namespace="")]
    public class MeetingBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> LearnDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LearnPlaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MeetingNoteField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MeetingPlaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> RegistrationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RegistrationPlaceField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> LearnDate {
            get {
                return this.LearnDateField;
            }
            set {
                if ((this.LearnDateField.Equals(value) != true)) {
                    this.LearnDateField = value;
                    this.RaisePropertyChanged("LearnDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LearnPlace {
            get {
                return this.LearnPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.LearnPlaceField, value) != true)) {
                    this.LearnPlaceField = value;
                    this.RaisePropertyChanged("LearnPlace");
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
        public string MeetingNote {
            get {
                return this.MeetingNoteField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingNoteField, value) != true)) {
                    this.MeetingNoteField = value;
                    this.RaisePropertyChanged("MeetingNote");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string MeetingPlace {
            get {
                return this.MeetingPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingPlaceField, value) != true)) {
                    this.MeetingPlaceField = value;
                    this.RaisePropertyChanged("MeetingPlace");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> RegistrationDate {
            get {
                return this.RegistrationDateField;
            }
            set {
                if ((this.RegistrationDateField.Equals(value) != true)) {
                    this.RegistrationDateField = value;
                    this.RaisePropertyChanged("RegistrationDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RegistrationPlace {
            get {
                return this.RegistrationPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.RegistrationPlaceField, value) != true)) {
                    this.RegistrationPlaceField = value;
                    this.RaisePropertyChanged("RegistrationPlace");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingWorkerBankruptMessage", Namespace="")]
    public class MeetingWorkerBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> BallotsReceptionEndDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BallotsSendPostAddressField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MeetingFormField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MeetingSiteField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NoticeField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> BallotsReceptionEndDate {
            get {
                return this.BallotsReceptionEndDateField;
            }
            set {
                if ((this.BallotsReceptionEndDateField.Equals(value) != true)) {
                    this.BallotsReceptionEndDateField = value;
                    this.RaisePropertyChanged("BallotsReceptionEndDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string BallotsSendPostAddress {
            get {
                return this.BallotsSendPostAddressField;
            }
            set {
                if ((object.ReferenceEquals(this.BallotsSendPostAddressField, value) != true)) {
                    this.BallotsSendPostAddressField = value;
                    this.RaisePropertyChanged("BallotsSendPostAddress");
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
        public string MeetingForm {
            get {
                return this.MeetingFormField;
            }
            set {
                if ((object.ReferenceEquals(this.MeetingFormField, value) != true)) {
                    this.MeetingFormField = value;
                    this.RaisePropertyChanged("MeetingForm");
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
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingWorkerResultBankruptMessage", Namespace="")]
    public class MeetingWorkerResultBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsLeadByArbitrManagerField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> MeetingNoticeDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<decimal> RequirementSummField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> WorkersCountField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsLeadByArbitrManager {
            get {
                return this.IsLeadByArbitrManagerField;
            }
            set {
                if ((this.IsLeadByArbitrManagerField.Equals(value) != true)) {
                    this.IsLeadByArbitrManagerField = value;
                    this.RaisePropertyChanged("IsLeadByArbitrManager");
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
        public System.Nullable<System.DateTime> MeetingNoticeDate {
            get {
                return this.MeetingNoticeDateField;
            }
            set {
                if ((this.MeetingNoticeDateField.Equals(value) != true)) {
                    this.MeetingNoticeDateField = value;
                    this.RaisePropertyChanged("MeetingNoticeDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> RequirementSumm {
            get {
                return this.RequirementSummField;
            }
            set {
                if ((this.RequirementSummField.Equals(value) != true)) {
                    this.RequirementSummField = value;
                    this.RaisePropertyChanged("RequirementSumm");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> WorkersCount {
            get {
                return this.WorkersCountField;
            }
            set {
                if ((this.WorkersCountField.Equals(value) != true)) {
                    this.WorkersCountField = value;
                    this.RaisePropertyChanged("WorkersCount");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ReceivingCreditorDemandBankruptMessage", Namespace="")]
    public class ReceivingCreditorDemandBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CreditorNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DemandDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<decimal> DemandSumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReasonOccurenceField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CreditorName {
            get {
                return this.CreditorNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CreditorNameField, value) != true)) {
                    this.CreditorNameField = value;
                    this.RaisePropertyChanged("CreditorName");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DemandDate {
            get {
                return this.DemandDateField;
            }
            set {
                if ((this.DemandDateField.Equals(value) != true)) {
                    this.DemandDateField = value;
                    this.RaisePropertyChanged("DemandDate");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> DemandSum {
            get {
                return this.DemandSumField;
            }
            set {
                if ((this.DemandSumField.Equals(value) != true)) {
                    this.DemandSumField = value;
                    this.RaisePropertyChanged("DemandSum");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReasonOccurence {
            get {
                return this.ReasonOccurenceField;
            }
            set {
                if ((object.ReferenceEquals(this.ReasonOccurenceField, value) != true)) {
                    this.ReasonOccurenceField = value;
                    this.RaisePropertyChanged("ReasonOccurence");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="SaleContractResultBankruptMessage", Namespace="")]
    public class SaleContractResultBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DateContractField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MessageDataMessageInfoSaleContractResultFailureWinnerInfo FailureWinnerInfoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<decimal> PriceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MessageDataMessageInfoSaleContractResultPurchaserInfo PurchaserInfoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MessageDataMessageInfoSaleContractResultSaleContractResultType SaleContractResultTypeField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateContract {
            get {
                return this.DateContractField;
            }
            set {
                if ((this.DateContractField.Equals(value) != true)) {
                    this.DateContractField = value;
                    this.RaisePropertyChanged("DateContract");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoSaleContractResultFailureWinnerInfo FailureWinnerInfo {
            get {
                return this.FailureWinnerInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.FailureWinnerInfoField, value) != true)) {
                    this.FailureWinnerInfoField = value;
                    this.RaisePropertyChanged("FailureWinnerInfo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> Price {
            get {
                return this.PriceField;
            }
            set {
                if ((this.PriceField.Equals(value) != true)) {
                    this.PriceField = value;
                    this.RaisePropertyChanged("Price");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoSaleContractResultPurchaserInfo PurchaserInfo {
            get {
                return this.PurchaserInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.PurchaserInfoField, value) != true)) {
                    this.PurchaserInfoField = value;
                    this.RaisePropertyChanged("PurchaserInfo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoSaleContractResultSaleContractResultType SaleContractResultType {
            get {
                return this.SaleContractResultTypeField;
            }
            set {
                if ((this.SaleContractResultTypeField.Equals(value) != true)) {
                    this.SaleContractResultTypeField = value;
                    this.RaisePropertyChanged("SaleContractResultType");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="SaleOrderPledgedPropertyBankruptMessage", Namespace="")]
    public class SaleOrderPledgedPropertyBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AdditionalTextField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> IdTradePlaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfPledgedPropertyLotPledgedPropertyLot[] LotTableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TradeSiteField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AdditionalText {
            get {
                return this.AdditionalTextField;
            }
            set {
                if ((object.ReferenceEquals(this.AdditionalTextField, value) != true)) {
                    this.AdditionalTextField = value;
                    this.RaisePropertyChanged("AdditionalText");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdTradePlace {
            get {
                return this.IdTradePlaceField;
            }
            set {
                if ((this.IdTradePlaceField.Equals(value) != true)) {
                    this.IdTradePlaceField = value;
                    this.RaisePropertyChanged("IdTradePlace");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ArrayOfPledgedPropertyLotPledgedPropertyLot[] LotTable {
            get {
                return this.LotTableField;
            }
            set {
                if ((object.ReferenceEquals(this.LotTableField, value) != true)) {
                    this.LotTableField = value;
                    this.RaisePropertyChanged("LotTable");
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
        public string TradeSite {
            get {
                return this.TradeSiteField;
            }
            set {
                if ((object.ReferenceEquals(this.TradeSiteField, value) != true)) {
                    this.TradeSiteField = value;
                    this.RaisePropertyChanged("TradeSite");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="TerminationAdministrationBankruptMessage", Namespace="")]
    public class TerminationAdministrationBankruptMessage : OBVEVO.CaseBook.CaseBook.AdministrationBankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private MessageDataMessageInfoTerminationAdministrationCause CauseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OtherCauseDescriptionField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public MessageDataMessageInfoTerminationAdministrationCause Cause {
            get {
                return this.CauseField;
            }
            set {
                if ((this.CauseField.Equals(value) != true)) {
                    this.CauseField = value;
                    this.RaisePropertyChanged("Cause");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string OtherCauseDescription {
            get {
                return this.OtherCauseDescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.OtherCauseDescriptionField, value) != true)) {
                    this.OtherCauseDescriptionField = value;
                    this.RaisePropertyChanged("OtherCauseDescription");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="TradeResultBankruptMessage", Namespace="")]
    public class TradeResultBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> IdAuctionMessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfTradeResultLotTradeResultLot[] LotTableField;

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
        public ArrayOfTradeResultLotTradeResultLot[] LotTable {
            get {
                return this.LotTableField;
            }
            set {
                if ((object.ReferenceEquals(this.LotTableField, value) != true)) {
                    this.LotTableField = value;
                    this.RaisePropertyChanged("LotTable");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="TransferAssertsForImplementationBankruptMessage", Namespace="")]
    public class TransferAssertsForImplementationBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DateSubmitField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> IdBeginExeProcessMessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumberExecutoryProcessField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateSubmit {
            get {
                return this.DateSubmitField;
            }
            set {
                if ((this.DateSubmitField.Equals(value) != true)) {
                    this.DateSubmitField = value;
                    this.RaisePropertyChanged("DateSubmit");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdBeginExeProcessMessage {
            get {
                return this.IdBeginExeProcessMessageField;
            }
            set {
                if ((this.IdBeginExeProcessMessageField.Equals(value) != true)) {
                    this.IdBeginExeProcessMessageField = value;
                    this.RaisePropertyChanged("IdBeginExeProcessMessage");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NumberExecutoryProcess {
            get {
                return this.NumberExecutoryProcessField;
            }
            set {
                if ((object.ReferenceEquals(this.NumberExecutoryProcessField, value) != true)) {
                    this.NumberExecutoryProcessField = value;
                    this.RaisePropertyChanged("NumberExecutoryProcess");
                }
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ViewDraftRestructuringPlanBankruptMessage", Namespace="")]
    public class ViewDraftRestructuringPlanBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PlaceOfAcquaintanceField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> BankruptcyAcknowledgmentAndStartOfRestructuringMessageId {
            get {
                return this.BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField;
            }
            set {
                if ((this.BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField.Equals(value) != true)) {
                    this.BankruptcyAcknowledgmentAndStartOfRestructuringMessageIdField = value;
                    this.RaisePropertyChanged("BankruptcyAcknowledgmentAndStartOfRestructuringMessageId");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PlaceOfAcquaintance {
            get {
                return this.PlaceOfAcquaintanceField;
            }
            set {
                if ((object.ReferenceEquals(this.PlaceOfAcquaintanceField, value) != true)) {
                    this.PlaceOfAcquaintanceField = value;
                    this.RaisePropertyChanged("PlaceOfAcquaintance");
                }
            }
        }
    }
}
