using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace OBVEVO.CaseBook.CaseBook
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ViewExecRestructuringPlanBankruptMessage", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models.BankruptMessages" +
        "")]
    public class ViewExecRestructuringPlanBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> DateEndRestructuringPlanExecutionField;
        
        [System.Runtime.Serialization.OptionalField()]
        private bool IncludedRegistryRequirmentsNotSatisfiedField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string PlaceOfAcquaintanceField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateEndRestructuringPlanExecution {
            get {
                return this.DateEndRestructuringPlanExecutionField;
            }
            set {
                if ((this.DateEndRestructuringPlanExecutionField.Equals(value) != true)) {
                    this.DateEndRestructuringPlanExecutionField = value;
                    this.RaisePropertyChanged("DateEndRestructuringPlanExecution");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IncludedRegistryRequirmentsNotSatisfied {
            get {
                return this.IncludedRegistryRequirmentsNotSatisfiedField;
            }
            set {
                if ((this.IncludedRegistryRequirmentsNotSatisfiedField.Equals(value) != true)) {
                    this.IncludedRegistryRequirmentsNotSatisfiedField = value;
                    this.RaisePropertyChanged("IncludedRegistryRequirmentsNotSatisfied");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RebuttalBankruptMessage", Namespace="")]
    public class RebuttalBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdRebuttedMessageField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdRebuttedMessage {
            get {
                return this.IdRebuttedMessageField;
            }
            set {
                if ((this.IdRebuttedMessageField.Equals(value) != true)) {
                    this.IdRebuttedMessageField = value;
                    this.RaisePropertyChanged("IdRebuttedMessage");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="BankOpenAccountDebtorBankruptMessage", Namespace="")]
    public class BankOpenAccountDebtorBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string BikField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string InnField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string NameField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string OgrnField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Bik {
            get {
                return this.BikField;
            }
            set {
                if ((object.ReferenceEquals(this.BikField, value) != true)) {
                    this.BikField = value;
                    this.RaisePropertyChanged("Bik");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Inn {
            get {
                return this.InnField;
            }
            set {
                if ((object.ReferenceEquals(this.InnField, value) != true)) {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Name {
            get {
                return this.NameField;
            }
            set {
                if ((object.ReferenceEquals(this.NameField, value) != true)) {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Ogrn {
            get {
                return this.OgrnField;
            }
            set {
                if ((object.ReferenceEquals(this.OgrnField, value) != true)) {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="CancelAuctionTradeResultBankruptMessage", Namespace="")]
    public class CancelAuctionTradeResultBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string CancellationReasonField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdCanceledMessageField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CancellationReason {
            get {
                return this.CancellationReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.CancellationReasonField, value) != true)) {
                    this.CancellationReasonField = value;
                    this.RaisePropertyChanged("CancellationReason");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdCanceledMessage {
            get {
                return this.IdCanceledMessageField;
            }
            set {
                if ((this.IdCanceledMessageField.Equals(value) != true)) {
                    this.IdCanceledMessageField = value;
                    this.RaisePropertyChanged("IdCanceledMessage");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ChangeAuctionBankruptMessage", Namespace="")]
    public class ChangeAuctionBankruptMessage : AuctionBankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string ChangeReasonField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdChangedMessageField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ChangeReason {
            get {
                return this.ChangeReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeReasonField, value) != true)) {
                    this.ChangeReasonField = value;
                    this.RaisePropertyChanged("ChangeReason");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdChangedMessage {
            get {
                return this.IdChangedMessageField;
            }
            set {
                if ((this.IdChangedMessageField.Equals(value) != true)) {
                    this.IdChangedMessageField = value;
                    this.RaisePropertyChanged("IdChangedMessage");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProcedureGrantingIndemnityBankruptMessage", Namespace="")]
    public class ProcedureGrantingIndemnityBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string ConsestApplicationPeriodField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string PropertyFamiliarizationProcedureField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string PropertyIndemnityOfferField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ConsestApplicationPeriod {
            get {
                return this.ConsestApplicationPeriodField;
            }
            set {
                if ((object.ReferenceEquals(this.ConsestApplicationPeriodField, value) != true)) {
                    this.ConsestApplicationPeriodField = value;
                    this.RaisePropertyChanged("ConsestApplicationPeriod");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PropertyFamiliarizationProcedure {
            get {
                return this.PropertyFamiliarizationProcedureField;
            }
            set {
                if ((object.ReferenceEquals(this.PropertyFamiliarizationProcedureField, value) != true)) {
                    this.PropertyFamiliarizationProcedureField = value;
                    this.RaisePropertyChanged("PropertyFamiliarizationProcedure");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PropertyIndemnityOffer {
            get {
                return this.PropertyIndemnityOfferField;
            }
            set {
                if ((object.ReferenceEquals(this.PropertyIndemnityOfferField, value) != true)) {
                    this.PropertyIndemnityOfferField = value;
                    this.RaisePropertyChanged("PropertyIndemnityOffer");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="CreditorChoiceRightSubsidiaryBankruptMessage", Namespace="")]
    public class CreditorChoiceRightSubsidiaryBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> SubsidiaryActDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> SubsidiaryMessageIdField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> SubsidiaryActDate {
            get {
                return this.SubsidiaryActDateField;
            }
            set {
                if ((this.SubsidiaryActDateField.Equals(value) != true)) {
                    this.SubsidiaryActDateField = value;
                    this.RaisePropertyChanged("SubsidiaryActDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> SubsidiaryMessageId {
            get {
                return this.SubsidiaryMessageIdField;
            }
            set {
                if ((this.SubsidiaryMessageIdField.Equals(value) != true)) {
                    this.SubsidiaryMessageIdField = value;
                    this.RaisePropertyChanged("SubsidiaryMessageId");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="AccessionDeclarationSubsidiaryBankruptMessage", Namespace="")]
    public class AccessionDeclarationSubsidiaryBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> DeclarationPersonSubsidiaryMessageIdField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> DeclarationPersonSubsidiaryMessageId {
            get {
                return this.DeclarationPersonSubsidiaryMessageIdField;
            }
            set {
                if ((this.DeclarationPersonSubsidiaryMessageIdField.Equals(value) != true)) {
                    this.DeclarationPersonSubsidiaryMessageIdField = value;
                    this.RaisePropertyChanged("DeclarationPersonSubsidiaryMessageId");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="StartSettlementBankruptMessage", Namespace="")]
    public class StartSettlementBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> SettlementStartDateField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> SettlementStartDate {
            get {
                return this.SettlementStartDateField;
            }
            set {
                if ((this.SettlementStartDateField.Equals(value) != true)) {
                    this.SettlementStartDateField = value;
                    this.RaisePropertyChanged("SettlementStartDate");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="CancelDeliberateBankruptcyBankruptMessage", Namespace="")]
    public class CancelDeliberateBankruptcyBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdCanceledMessageField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdCanceledMessage {
            get {
                return this.IdCanceledMessageField;
            }
            set {
                if ((this.IdCanceledMessageField.Equals(value) != true)) {
                    this.IdCanceledMessageField = value;
                    this.RaisePropertyChanged("IdCanceledMessage");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ChangeDeliberateBankruptcyBankruptMessage", Namespace="")]
    public class ChangeDeliberateBankruptcyBankruptMessage : DeliberateBankruptcyBankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> IdChangedMessageField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> IdChangedMessage {
            get {
                return this.IdChangedMessageField;
            }
            set {
                if ((this.IdChangedMessageField.Equals(value) != true)) {
                    this.IdChangedMessageField = value;
                    this.RaisePropertyChanged("IdChangedMessage");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActDealInvalid2BankruptMessage", Namespace="")]
    public class ActDealInvalid2BankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> CourtDecisionNoticeDateField;
        
        [System.Runtime.Serialization.OptionalField()]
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActReviewDealInvalid2BankruptMessage", Namespace="")]
    public class ActReviewDealInvalid2BankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private ActInfo[] ActsField;
        
        [System.Runtime.Serialization.OptionalField()]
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ChangeSaleContractResultBankruptMessage", Namespace="")]
    public class ChangeSaleContractResultBankruptMessage : SaleContractResult2BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string ChangeReasonField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> ChangedMessageIdField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ChangeReason {
            get {
                return this.ChangeReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.ChangeReasonField, value) != true)) {
                    this.ChangeReasonField = value;
                    this.RaisePropertyChanged("ChangeReason");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> ChangedMessageId {
            get {
                return this.ChangedMessageIdField;
            }
            set {
                if ((this.ChangedMessageIdField.Equals(value) != true)) {
                    this.ChangedMessageIdField = value;
                    this.RaisePropertyChanged("ChangedMessageId");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="MeetingParticipantsBuildingBankruptMessage", Namespace="")]
    public class MeetingParticipantsBuildingBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string MaterialsFamiliarizationOrderField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string MeetingSiteField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string MembersRegistrationOrderField;
        
        [System.Runtime.Serialization.OptionalField()]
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="PartBuildMonetaryClaimBankruptMessage", Namespace="")]
    public class PartBuildMonetaryClaimBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private string ArbitralCourtField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string ConsequencesField;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ArbitralCourt {
            get {
                return this.ArbitralCourtField;
            }
            set {
                if ((object.ReferenceEquals(this.ArbitralCourtField, value) != true)) {
                    this.ArbitralCourtField = value;
                    this.RaisePropertyChanged("ArbitralCourt");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Consequences {
            get {
                return this.ConsequencesField;
            }
            set {
                if ((object.ReferenceEquals(this.ConsequencesField, value) != true)) {
                    this.ConsequencesField = value;
                    this.RaisePropertyChanged("Consequences");
                }
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ReducingSizeShareCapitalBankruptMessage", Namespace="")]
    public class ReducingSizeShareCapitalBankruptMessage : BankruptMessage {
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<decimal> CharterCapitalSumField;
        
        [System.Runtime.Serialization.OptionalField()]
        private bool IncreaseCapitalDecisionCanceledField;
        
        [System.Runtime.Serialization.OptionalField()]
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
