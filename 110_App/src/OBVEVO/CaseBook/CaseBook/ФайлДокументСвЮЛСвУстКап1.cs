namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУстКап", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУстКап1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДробьТип1 ДоляРубляField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУстКапНаимВидКап1 НаимВидКапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУстКапСведУмУК1 СведУмУКField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal СумКапField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.ГРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаField, value) != true)) {
                    this.ГРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.ГРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true)) {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДробьТип1 ДоляРубля {
            get {
                return this.ДоляРубляField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляРубляField, value) != true)) {
                    this.ДоляРубляField = value;
                    this.RaisePropertyChanged("ДоляРубля");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУстКапНаимВидКап1 НаимВидКап {
            get {
                return this.НаимВидКапField;
            }
            set {
                if ((this.НаимВидКапField.Equals(value) != true)) {
                    this.НаимВидКапField = value;
                    this.RaisePropertyChanged("НаимВидКап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУстКапСведУмУК1 СведУмУК {
            get {
                return this.СведУмУКField;
            }
            set {
                if ((object.ReferenceEquals(this.СведУмУКField, value) != true)) {
                    this.СведУмУКField = value;
                    this.RaisePropertyChanged("СведУмУК");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal СумКап {
            get {
                return this.СумКапField;
            }
            set {
                if ((this.СумКапField.Equals(value) != true)) {
                    this.СумКапField = value;
                    this.RaisePropertyChanged("СумКап");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
