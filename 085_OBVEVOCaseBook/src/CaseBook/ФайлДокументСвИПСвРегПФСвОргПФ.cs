namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегПФСвОргПФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвРегПФСвОргПФ : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кодПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимПФField;
        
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
        public string КодПФ {
            get {
                return this.кодПФField;
            }
            set {
                if ((object.ReferenceEquals(this.кодПФField, value) != true)) {
                    this.кодПФField = value;
                    this.RaisePropertyChanged("КодПФ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимПФ {
            get {
                return this.наимПФField;
            }
            set {
                if ((object.ReferenceEquals(this.наимПФField, value) != true)) {
                    this.наимПФField = value;
                    this.RaisePropertyChanged("НаимПФ");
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
