namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегОрг", Namespace="")]
    public class ФайлДокументСвИПСвРегОрг1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string адрРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кодНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 грнипДатаField;
        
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
        public string КодНО {
            get {
                return this.кодНОField;
            }
            set {
                if ((object.ReferenceEquals(this.кодНОField, value) != true)) {
                    this.кодНОField = value;
                    this.RaisePropertyChanged("КодНО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимНО {
            get {
                return this.наимНОField;
            }
            set {
                if ((object.ReferenceEquals(this.наимНОField, value) != true)) {
                    this.наимНОField = value;
                    this.RaisePropertyChanged("НаимНО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string АдрРО {
            get {
                return this.адрРОField;
            }
            set {
                if ((object.ReferenceEquals(this.адрРОField, value) != true)) {
                    this.адрРОField = value;
                    this.RaisePropertyChanged("АдрРО");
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
