namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСвид", Namespace="")]
    [System.SerializableAttribute()]
    public partial class ФайлДокументСвИПСвЗапЕГРИПСвСвид1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаВыдСвидField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомерField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string СерияField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаСвидНедField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
        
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
        public System.DateTime ДатаВыдСвид {
            get {
                return this.ДатаВыдСвидField;
            }
            set {
                if ((this.ДатаВыдСвидField.Equals(value) != true)) {
                    this.ДатаВыдСвидField = value;
                    this.RaisePropertyChanged("ДатаВыдСвид");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Номер {
            get {
                return this.НомерField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерField, value) != true)) {
                    this.НомерField = value;
                    this.RaisePropertyChanged("Номер");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Серия {
            get {
                return this.СерияField;
            }
            set {
                if ((object.ReferenceEquals(this.СерияField, value) != true)) {
                    this.СерияField = value;
                    this.RaisePropertyChanged("Серия");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДатаСвидНед {
            get {
                return this.ГРНИПДатаСвидНедField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаСвидНедField, value) != true)) {
                    this.ГРНИПДатаСвидНедField = value;
                    this.RaisePropertyChanged("ГРНИПДатаСвидНед");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent2 = this.PropertyChangedEvent;
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent3;
                do {
                    PropertyChangedEvent3 = PropertyChangedEvent2;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent4 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChangedEvent3, value)));
                    PropertyChangedEvent2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, PropertyChangedEvent4, PropertyChangedEvent3);
                }
                while ((PropertyChangedEvent2 != PropertyChangedEvent3));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent2 = this.PropertyChangedEvent;
                System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent3;
                do {
                    PropertyChangedEvent3 = PropertyChangedEvent2;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent4 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChangedEvent3, value)));
                    PropertyChangedEvent2 = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, PropertyChangedEvent4, PropertyChangedEvent3);
                }
                while ((PropertyChangedEvent2 != PropertyChangedEvent3));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
