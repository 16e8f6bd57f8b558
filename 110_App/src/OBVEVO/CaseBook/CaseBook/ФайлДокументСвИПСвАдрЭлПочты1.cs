namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвАдрЭлПочты", Namespace="")]
    public class ФайлДокументСвИПСвАдрЭлПочты1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string emailField;
        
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
        public string Email {
            get {
                return this.emailField;
            }
            set {
                if ((object.ReferenceEquals(this.emailField, value) != true)) {
                    this.emailField = value;
                    this.RaisePropertyChanged("Email");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
