namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвПредш", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвПредш1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛПолнField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПредшСвЮЛсложнРеорг1 СвЮЛсложнРеоргField;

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
        public ГРНДатаТип1 ГРНДата {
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

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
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

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИНН {
            get {
                return this.ИННField;
            }
            set {
                if ((object.ReferenceEquals(this.ИННField, value) != true)) {
                    this.ИННField = value;
                    this.RaisePropertyChanged("ИНН");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимЮЛПолн {
            get {
                return this.НаимЮЛПолнField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимЮЛПолнField, value) != true)) {
                    this.НаимЮЛПолнField = value;
                    this.RaisePropertyChanged("НаимЮЛПолн");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОГРН {
            get {
                return this.ОГРНField;
            }
            set {
                if ((object.ReferenceEquals(this.ОГРНField, value) != true)) {
                    this.ОГРНField = value;
                    this.RaisePropertyChanged("ОГРН");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПредшСвЮЛсложнРеорг1 СвЮЛсложнРеорг {
            get {
                return this.СвЮЛсложнРеоргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвЮЛсложнРеоргField, value) != true)) {
                    this.СвЮЛсложнРеоргField = value;
                    this.RaisePropertyChanged("СвЮЛсложнРеорг");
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
