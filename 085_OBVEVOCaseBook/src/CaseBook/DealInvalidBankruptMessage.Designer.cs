namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DealInvalidBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class DealInvalidBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DealParticipant[] DealParticipantsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DeclarationDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DeclarationNoticeDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsApplyByArbitrManagerField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DeclarationDate {
            get {
                return this.DeclarationDateField;
            }
            set {
                if ((this.DeclarationDateField.Equals(value) != true)) {
                    this.DeclarationDateField = value;
                    this.RaisePropertyChanged("DeclarationDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DeclarationNoticeDate {
            get {
                return this.DeclarationNoticeDateField;
            }
            set {
                if ((this.DeclarationNoticeDateField.Equals(value) != true)) {
                    this.DeclarationNoticeDateField = value;
                    this.RaisePropertyChanged("DeclarationNoticeDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsApplyByArbitrManager {
            get {
                return this.IsApplyByArbitrManagerField;
            }
            set {
                if ((this.IsApplyByArbitrManagerField.Equals(value) != true)) {
                    this.IsApplyByArbitrManagerField = value;
                    this.RaisePropertyChanged("IsApplyByArbitrManager");
                }
            }
        }
    }
}
