namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвКФХПредш", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвКФХПредш1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНИПField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 СвФЛField;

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
        public string ОГРНИП {
            get {
                return this.ОГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.ОГРНИПField, value) != true)) {
                    this.ОГРНИПField = value;
                    this.RaisePropertyChanged("ОГРНИП");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвФЛЕГРЮЛТип1 СвФЛ {
            get {
                return this.СвФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвФЛField, value) != true)) {
                    this.СвФЛField = value;
                    this.RaisePropertyChanged("СвФЛ");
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
