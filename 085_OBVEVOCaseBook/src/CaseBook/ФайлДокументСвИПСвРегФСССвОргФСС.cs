namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегФСССвОргФСС", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвРегФСССвОргФСС : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кодФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимФССField;
        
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
        public string КодФСС {
            get {
                return this.кодФССField;
            }
            set {
                if ((object.ReferenceEquals(this.кодФССField, value) != true)) {
                    this.кодФССField = value;
                    this.RaisePropertyChanged("КодФСС");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимФСС {
            get {
                return this.наимФССField;
            }
            set {
                if ((object.ReferenceEquals(this.наимФССField, value) != true)) {
                    this.наимФССField = value;
                    this.RaisePropertyChanged("НаимФСС");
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
