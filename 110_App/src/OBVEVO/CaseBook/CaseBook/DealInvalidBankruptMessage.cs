namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DealInvalidBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class DealInvalidBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private DealParticipant[] DealParticipantsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DeclarationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> DeclarationNoticeDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsApplyByArbitrManagerField;

        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public DealParticipant[] DealParticipants {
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
        
        /// <remarks/>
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
        
        /// <remarks/>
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
        
        /// <remarks/>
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
