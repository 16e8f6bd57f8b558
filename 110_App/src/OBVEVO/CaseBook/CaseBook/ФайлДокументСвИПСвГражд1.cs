namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвГражд", Namespace="")]
    public class ФайлДокументСвИПСвГражд1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвГраждВидГражд1 видГраждField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимСтранField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string оКСМField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 грнипДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 грнипДатаИсprField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвГраждВидГражд1 ВидГражд {
            get {
                return this.видГраждField;
            }
            set {
                if ((this.видГраждField.Equals(value) != true)) {
                    this.видГраждField = value;
                    this.RaisePropertyChanged("ВидГражд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтран {
            get {
                return this.наимСтранField;
            }
            set {
                if ((object.ReferenceEquals(this.наимСтранField, value) != true)) {
                    this.наимСтранField = value;
                    this.RaisePropertyChanged("НаимСтран");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОКСМ {
            get {
                return this.оКСМField;
            }
            set {
                if ((object.ReferenceEquals(this.оКСМField, value) != true)) {
                    this.оКСМField = value;
                    this.RaisePropertyChanged("ОКСМ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДата {
            get {
                return this.грнипДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.грнипДатаField, value) != true)) {
                    this.грнипДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
            get {
                return this.грнипДатаИсprField;
            }
            set {
                if ((object.ReferenceEquals(this.грнипДатаИсprField, value) != true)) {
                    this.грнипДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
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
