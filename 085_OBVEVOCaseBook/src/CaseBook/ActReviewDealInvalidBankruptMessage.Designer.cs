namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActReviewDealInvalidBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActReviewDealInvalidBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> ActDealInvalidMessageIdField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> CourtDecisionNoticeDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool DealNotValidField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DealParticipant[] DealParticipantsField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> ActDealInvalidMessageId {
            get {
                return this.ActDealInvalidMessageIdField;
            }
            set {
                if ((this.ActDealInvalidMessageIdField.Equals(value) != true)) {
                    this.ActDealInvalidMessageIdField = value;
                    this.RaisePropertyChanged("ActDealInvalidMessageId");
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool DealNotValid {
            get {
                return this.DealNotValidField;
            }
            set {
                if ((this.DealNotValidField.Equals(value) != true)) {
                    this.DealNotValidField = value;
                    this.RaisePropertyChanged("DealNotValid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.DealParticipant[] DealParticipants {
            get {
                return this.DealParticipantsField;
            }
            set {
                if ((object.ReferenceEquals(this.DealParticipantsField, value) != true)) {
                    this.DealParticipantsField = value;
                    this.RaisePropertyChanged("DealParticipants");
                }
            }
        }
    }
}
