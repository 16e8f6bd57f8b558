 namespace OBVEVO.CaseBook.CaseBook {
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using System.Diagnostics;
    
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред", Namespace="")]
    [SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [OptionalFieldAttribute()]
        private string ИдЗапField;
        
        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап", Namespace="")]
    [SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаНед ГРНИПДатаНедField;
        
        [OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаИспр[] ГРНИПДатаИспрField;
        
        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
        public ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаНед ГРНИПДатаНед {
            get {
                return this.ГРНИПДатаНедField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаНедField, value) != true)) {
                    this.ГРНИПДатаНедField = value;
                    this.RaisePropertyChanged("ГРНИПДатаНед");
                }
            }
        }
        
        [DataMemberAttribute(Order=1)]
        public ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаИспр[] ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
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
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСведПредДок", Namespace="")]
    [SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИПСведПредДок1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [OptionalFieldAttribute()]
        private string НаимДокField;
        
        [OptionalFieldAttribute()]
        private string НомДокField;
        
        [OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаДокField;
        
        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
        public string НаимДок {
            get {
                return this.НаимДокField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимДокField, value) != true)) {
                    this.НаимДокField = value;
                    this.RaisePropertyChanged("НаимДок");
                }
            }
        }
        
        [DataMemberAttribute()]
        public string НомДок {
            get {
                return this.НомДокField;
            }
            set {
                if ((object.ReferenceEquals(this.НомДокField, value) != true)) {
                    this.НомДокField = value;
                    this.RaisePropertyChanged("НомДок");
                }
            }
        }
        
        [DataMemberAttribute(Order=2)]
        public System.Nullable<System.DateTime> ДатаДок {
            get {
                return this.ДатаДокField;
            }
            set {
                if ((this.ДатаДокField.Equals(value) != true)) {
                    this.ДатаДокField = value;
                    this.RaisePropertyChanged("ДатаДок");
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
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСвид", Namespace="")]
    [SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИПСвСвид1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [OptionalFieldAttribute()]
        private System.DateTime ДатаВыдСвидField;
        
        [OptionalFieldAttribute()]
        private string НомерField;
        
        [OptionalFieldAttribute()]
        private string СерияField;
        
        [OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаСвидНедField;
        
        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute(Order=3)]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаНед", Namespace="")]
    [SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаНед : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [OptionalFieldAttribute()]
        private string ИдЗапField;
        
        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаИспр", Namespace="")]
    [SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗапГРНИПДатаИспр : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [OptionalFieldAttribute()]
        private string ИдЗапField;
        
        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="RiskFactorsRequest", Namespace="")]
    [SerializableAttribute()]
    public class RiskFactorsRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private string InnField;

        [OptionalFieldAttribute()]
        private string OgrnField;

        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public string Inn {
            get {
                return this.InnField;
            }
            set {
                if ((object.ReferenceEquals(this.InnField, value) != true)) {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }
        
        [DataMemberAttribute()]
        public string Ogrn {
            get {
                return this.OgrnField;
            }
            set {
                if ((object.ReferenceEquals(this.OgrnField, value) != true)) {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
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
