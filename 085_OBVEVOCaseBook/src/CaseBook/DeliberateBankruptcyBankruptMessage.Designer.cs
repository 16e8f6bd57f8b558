namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DeliberateBankruptcyBankruptMessage", Namespace="")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OBVEVO.CaseBook.CaseBook.ChangeDeliberateBankruptcyBankruptMessage))]
    [System.SerializableAttribute()]
    public class DeliberateBankruptcyBankruptMessage : OBVEVO.CaseBook.CaseBook.BankruptMessage {

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DeliberateBankruptcySigns DeliberateBankruptcySignsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DeliberateSignsNotSearchedReasonField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FakeBankruptcySigns FakeBankruptcySignsField;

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
}
