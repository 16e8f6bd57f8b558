namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ActDealInvalidBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class ActDealInvalidBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> CourtDecisionNoticeDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> DealInvalidMessageIdField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool DealNotValidField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DealParticipant[] DealParticipantsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DealInvalidMessageNumberField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DealInvalidMessageDateField;
        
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
        public System.Nullable<int> DealInvalidMessageId {
            get {
                return this.DealInvalidMessageIdField;
            }
            set {
                if ((this.DealInvalidMessageIdField.Equals(value) != true)) {
                    this.DealInvalidMessageIdField = value;
                    this.RaisePropertyChanged("DealInvalidMessageId");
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public string DealInvalidMessageNumber {
            get {
                return this.DealInvalidMessageNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.DealInvalidMessageNumberField, value) != true)) {
                    this.DealInvalidMessageNumberField = value;
                    this.RaisePropertyChanged("DealInvalidMessageNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public System.Nullable<System.DateTime> DealInvalidMessageDate {
            get {
                return this.DealInvalidMessageDateField;
            }
            set {
                if ((this.DealInvalidMessageDateField.Equals(value) != true)) {
                    this.DealInvalidMessageDateField = value;
                    this.RaisePropertyChanged("DealInvalidMessageDate");
                }
            }
        }
    }
}
