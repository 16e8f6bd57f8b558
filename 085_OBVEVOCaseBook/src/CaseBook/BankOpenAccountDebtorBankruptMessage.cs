namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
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
}
