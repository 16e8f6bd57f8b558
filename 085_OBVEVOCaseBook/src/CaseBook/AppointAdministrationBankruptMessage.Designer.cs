namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AppointAdministrationBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class AppointAdministrationBankruptMessage : OBVEVO.CaseBook.CaseBook.AdministrationBankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> AdministrationDateFromField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AdministrationPeriodField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.MessageDataMessageInfoAppointAdministrationAuthorityCredentionalsLimitation AuthorityCredentionalsLimitationField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReasonsField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> AdministrationDateFrom {
            get {
                return this.AdministrationDateFromField;
            }
            set {
                if ((this.AdministrationDateFromField.Equals(value) != true)) {
                    this.AdministrationDateFromField = value;
                    this.RaisePropertyChanged("AdministrationDateFrom");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AdministrationPeriod {
            get {
                return this.AdministrationPeriodField;
            }
            set {
                if ((object.ReferenceEquals(this.AdministrationPeriodField, value) != true)) {
                    this.AdministrationPeriodField = value;
                    this.RaisePropertyChanged("AdministrationPeriod");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.MessageDataMessageInfoAppointAdministrationAuthorityCredentionalsLimitation AuthorityCredentionalsLimitation {
            get {
                return this.AuthorityCredentionalsLimitationField;
            }
            set {
                if ((this.AuthorityCredentionalsLimitationField.Equals(value) != true)) {
                    this.AuthorityCredentionalsLimitationField = value;
                    this.RaisePropertyChanged("AuthorityCredentionalsLimitation");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Reasons {
            get {
                return this.ReasonsField;
            }
            set {
                if ((object.ReferenceEquals(this.ReasonsField, value) != true)) {
                    this.ReasonsField = value;
                    this.RaisePropertyChanged("Reasons");
                }
            }
        }
    }
}
