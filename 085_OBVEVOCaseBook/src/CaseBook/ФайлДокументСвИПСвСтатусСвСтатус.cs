namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвСтатусСвСтатус", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвСтатусСвСтатус : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кодСтатусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимСтатусField;
        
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
        public string КодСтатус {
            get {
                return this.кодСтатусField;
            }
            set {
                if ((object.ReferenceEquals(this.кодСтатусField, value) != true)) {
                    this.кодСтатусField = value;
                    this.RaisePropertyChanged("КодСтатус");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтатус {
            get {
                return this.наимСтатусField;
            }
            set {
                if ((object.ReferenceEquals(this.наимСтатусField, value) != true)) {
                    this.наимСтатусField = value;
                    this.RaisePropertyChanged("НаимСтатус");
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
