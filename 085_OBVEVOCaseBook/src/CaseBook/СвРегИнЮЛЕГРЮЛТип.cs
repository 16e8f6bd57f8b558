namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвРегИнЮЛЕГРЮЛТип", Namespace="")]
    [System.SerializableAttribute()]
    public class СвРегИнЮЛЕГРЮЛТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string АдрСтрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимСтранField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОКСМField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомерField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаИспрField;
        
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
        public string АдрСтр {
            get {
                return this.АдрСтрField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрСтрField, value) != true)) {
                    this.АдрСтрField = value;
                    this.RaisePropertyChanged("АдрСтр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРег {
            get {
                return this.ДатаРегField;
            }
            set {
                if ((this.ДатаРегField.Equals(value) != true)) {
                    this.ДатаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРегОрг {
            get {
                return this.НаимРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимРегОргField, value) != true)) {
                    this.НаимРегОргField = value;
                    this.RaisePropertyChanged("НаимРегОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтран {
            get {
                return this.НаимСтранField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСтранField, value) != true)) {
                    this.НаимСтранField = value;
                    this.RaisePropertyChanged("НаимСтран");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОКСМ {
            get {
                return this.ОКСМField;
            }
            set {
                if ((object.ReferenceEquals(this.ОКСМField, value) != true)) {
                    this.ОКСМField = value;
                    this.RaisePropertyChanged("ОКСМ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомер {
            get {
                return this.РегНомерField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомерField, value) != true)) {
                    this.РегНомерField = value;
                    this.RaisePropertyChanged("РегНомер");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public ГРНДатаТип ГРНДата {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public ГРНДатаТип ГРНДатаИспр {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
