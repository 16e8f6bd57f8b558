namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегИП", Namespace="")]
    public class ФайлДокументСвИПСвРегИП1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаОГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string оГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string регНомField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегИПСвКФХ1 свКФХField;
        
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
        public string РегНом {
            get {
                return this.регНомField;
            }
            set {
                if ((object.ReferenceEquals(this.регНомField, value) != true)) {
                    this.регНомField = value;
                    this.RaisePropertyChanged("РегНом");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРег {
            get {
                return this.датаРегField;
            }
            set {
                if ((this.датаРегField.Equals(value) != true)) {
                    this.датаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОГРНИП {
            get {
                return this.оГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.оГРНИПField, value) != true)) {
                    this.оГРНИПField = value;
                    this.RaisePropertyChanged("ОГРНИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОГРНИП {
            get {
                return this.датаОГРНИПField;
            }
            set {
                if ((this.датаОГРНИПField.Equals(value) != true)) {
                    this.датаОГРНИПField = value;
                    this.RaisePropertyChanged("ДатаОГРНИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРО {
            get {
                return this.наимРОField;
            }
            set {
                if ((object.ReferenceEquals(this.наимРОField, value) != true)) {
                    this.наимРОField = value;
                    this.RaisePropertyChanged("НаимРО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегИПСвКФХ1 СвКФХ {
            get {
                return this.свКФХField;
            }
            set {
                if ((object.ReferenceEquals(this.свКФХField, value) != true)) {
                    this.свКФХField = value;
                    this.RaisePropertyChanged("СвКФХ");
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
