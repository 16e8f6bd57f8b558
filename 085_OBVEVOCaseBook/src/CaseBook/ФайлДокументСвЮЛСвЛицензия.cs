namespace OBVEVO.CaseBook.CaseBook
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЛицензия", Namespace="")]
    public class ФайлДокументСвЮЛСвЛицензия : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string видЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime датаЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime датаНачЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаОкончЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string номЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string серЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] наимЛицВидДеятField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] местоДейстЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string лицОргВыдЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЛицензияСвПриостЛиц свПриостЛицField;
        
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
        public string ВидЛиц {
            get {
                return this.видЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.видЛицField, value) != true)) {
                    this.видЛицField = value;
                    this.RaisePropertyChanged("ВидЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаЛиц {
            get {
                return this.датаЛицField;
            }
            set {
                if ((this.датаЛицField.Equals(value) != true)) {
                    this.датаЛицField = value;
                    this.RaisePropertyChanged("ДатаЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаНачЛиц {
            get {
                return this.датаНачЛицField;
            }
            set {
                if ((this.датаНачЛицField.Equals(value) != true)) {
                    this.датаНачЛицField = value;
                    this.RaisePropertyChanged("ДатаНачЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОкончЛиц {
            get {
                return this.датаОкончЛицField;
            }
            set {
                if ((this.датаОкончЛицField.Equals(value) != true)) {
                    this.датаОкончЛицField = value;
                    this.RaisePropertyChanged("ДатаОкончЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомЛиц {
            get {
                return this.номЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.номЛицField, value) != true)) {
                    this.номЛицField = value;
                    this.RaisePropertyChanged("НомЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СерЛиц {
            get {
                return this.серЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.серЛицField, value) != true)) {
                    this.серЛицField = value;
                    this.RaisePropertyChanged("СерЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public string[] НаимЛицВидДеят {
            get {
                return this.наимЛицВидДеятField;
            }
            set {
                if ((object.ReferenceEquals(this.наимЛицВидДеятField, value) != true)) {
                    this.наимЛицВидДеятField = value;
                    this.RaisePropertyChanged("НаимЛицВидДеят");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public string[] МестоДейстЛиц {
            get {
                return this.местоДейстЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.местоДейстЛицField, value) != true)) {
                    this.местоДейстЛицField = value;
                    this.RaisePropertyChanged("МестоДейстЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public string ЛицОргВыдЛиц {
            get {
                return this.лицОргВыдЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.лицОргВыдЛицField, value) != true)) {
                    this.лицОргВыдЛицField = value;
                    this.RaisePropertyChanged("ЛицОргВыдЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public ГРНДатаТип ГРНДата {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public ГРНДатаТип ГРНДатаИспр {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=11)]
        public ФайлДокументСвЮЛСвЛицензияСвПриостЛиц СвПриостЛиц {
            get {
                return this.свПриостЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.свПриостЛицField, value) != true)) {
                    this.свПриостЛицField = value;
                    this.RaisePropertyChanged("СвПриостЛиц");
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
