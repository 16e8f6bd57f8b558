namespace OBVEVO.CaseBook.CaseBook
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвПредш", Namespace="")]
    public class ФайлДокументСвЮЛСвПредш : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛПолнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПредшСвЮЛсложнРеорг свЮЛсложнРеоргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаИсправField;
        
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
        public ФайлДокументСвЮЛСвПредшСвЮЛсложнРеорг СвЮЛсложнРеорг {
            get {
                return this.свЮЛсложнРеоргField;
            }
            set {
                if ((object.ReferenceEquals(this.свЮЛсложнРеоргField, value) != true)) {
                    this.свЮЛсложнРеоргField = value;
                    this.RaisePropertyChanged("СвЮЛсложнРеорг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
