namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСведДолжнФЛСвДолжн", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСведДолжнФЛСвДолжн1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string видДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимВидДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string оГРНИПField;
        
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
        public string ВидДолжн {
            get {
                return this.видДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.видДолжнField, value) != true)) {
                    this.видДолжнField = value;
                    this.RaisePropertyChanged("ВидДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсправField, value) != true)) {
                    this.гРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимВидДолжн {
            get {
                return this.наимВидДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.наимВидДолжнField, value) != true)) {
                    this.наимВидДолжнField = value;
                    this.RaisePropertyChanged("НаимВидДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимДолжн {
            get {
                return this.наимДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.наимДолжнField, value) != true)) {
                    this.наимДолжнField = value;
                    this.RaisePropertyChanged("НаимДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОГРНИП {
            get {
                return this.оГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.оГРНИПField, value) != true)) {
                    this.оГРНИПField = value;
                    this.RaisePropertyChanged("ОГРНИП");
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
