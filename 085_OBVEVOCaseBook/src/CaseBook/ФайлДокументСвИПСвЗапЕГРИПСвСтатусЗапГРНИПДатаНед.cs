namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаНед", Namespace="")]
    [System.SerializableAttribute()]
    public partial class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаНед : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИдЗапField;
        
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
        public string ГРНИП {
            get {
                return this.ГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПField, value) != true)) {
                    this.ГРНИПField = value;
                    this.RaisePropertyChanged("ГРНИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаЗап {
            get {
                return this.ДатаЗапField;
            }
            set {
                if ((this.ДатаЗапField.Equals(value) != true)) {
                    this.ДатаЗапField = value;
                    this.RaisePropertyChanged("ДатаЗап");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИдЗап {
            get {
                return this.ИдЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ИдЗапField, value) != true)) {
                    this.ИдЗапField = value;
                    this.RaisePropertyChanged("ИдЗап");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаИспр", Namespace="")]
    [System.SerializableAttribute()]
    public partial class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаИспр : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИдЗапField;
        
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
        public string ГРНИП {
            get {
                return this.ГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПField, value) != true)) {
                    this.ГРНИПField = value;
                    this.RaisePropertyChanged("ГРНИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаЗап {
            get {
                return this.ДатаЗапField;
            }
            set {
                if ((this.ДатаЗапField.Equals(value) != true)) {
                    this.ДатаЗапField = value;
                    this.RaisePropertyChanged("ДатаЗап");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИдЗап {
            get {
                return this.ИдЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ИдЗапField, value) != true)) {
                    this.ИдЗапField = value;
                    this.RaisePropertyChanged("ИдЗап");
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
