namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CommitteeBankruptMessage", Namespace="")]
    [System.SerializableAttribute()]
    public class CommitteeBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> MeetingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MeetingSiteField;

        /// <remarks/>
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
        
        /// <remarks/>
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
    }
}
