namespace OBVEVO.CaseBook.CaseBook
{
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization;
    using System.ComponentModel;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвУчетНО", Namespace="")]
    public class ФайлДокументСвИПСвУчетНО1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаПостУчField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвУчетНОСвНО1 СвНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаИспрField;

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
        public System.DateTime ДатаПостУч {
            get {
                return this.ДатаПостУчField;
            }
            set {
                if ((this.ДатаПостУчField.Equals(value) != true)) {
                    this.ДатаПостУчField = value;
                    this.RaisePropertyChanged("ДатаПостУч");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИННФЛ {
            get {
                return this.ИННФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.ИННФЛField, value) != true)) {
                    this.ИННФЛField = value;
                    this.RaisePropertyChanged("ИННФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвУчетНОСвНО1 СвНО {
            get {
                return this.СвНОField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНОField, value) != true)) {
                    this.СвНОField = value;
                    this.RaisePropertyChanged("СвНО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегПФ", Namespace="")]
    public class ФайлДокументСвИПСвРегПФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегПФСвОргПФ1 СвОргПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаИспрField;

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
        public System.DateTime ДатаРег {
            get {
                return this.ДатаРегField;
            }
            set {
                if ((this.ДатаРегField.Equals(value) != true)) {
                    this.ДатаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомПФ {
            get {
                return this.РегНомПФField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомПФField, value) != true)) {
                    this.РегНомПФField = value;
                    this.RaisePropertyChanged("РегНомПФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегПФСвОргПФ1 СвОргПФ {
            get {
                return this.СвОргПФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОргПФField, value) != true)) {
                    this.СвОргПФField = value;
                    this.RaisePropertyChanged("СвОргПФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегФСС", Namespace="")]
    public class ФайлДокументСвИПСвРегФСС1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегФСССвОргФСС1 СвОргФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаИспрField;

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
        public System.DateTime ДатаРег {
            get {
                return this.ДатаРегField;
            }
            set {
                if ((this.ДатаРегField.Equals(value) != true)) {
                    this.ДатаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомФСС {
            get {
                return this.РегНомФССField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомФССField, value) != true)) {
                    this.РегНомФССField = value;
                    this.RaisePropertyChanged("РегНомФСС");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегФСССвОргФСС1 СвОргФСС {
            get {
                return this.СвОргФССField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОргФССField, value) != true)) {
                    this.СвОргФССField = value;
                    this.RaisePropertyChanged("СвОргФСС");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвОКВЭД", Namespace="")]
    public class ФайлДокументСвИПСвОКВЭД1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвОКВЭДСвОКВЭДОсн СвОКВЭДОснField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвОКВЭДСвОКВЭДДоп[] СвОКВЭДДопField;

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
        public ФайлДокументСвИПСвОКВЭДСвОКВЭДОсн СвОКВЭДОсн {
            get {
                return this.СвОКВЭДОснField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОКВЭДОснField, value) != true)) {
                    this.СвОКВЭДОснField = value;
                    this.RaisePropertyChanged("СвОКВЭДОсн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public ФайлДокументСвИПСвОКВЭДСвОКВЭДДоп[] СвОКВЭДДоп {
            get {
                return this.СвОКВЭДДопField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОКВЭДДопField, value) != true)) {
                    this.СвОКВЭДДопField = value;
                    this.RaisePropertyChanged("СвОКВЭДДоп");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЛицензия", Namespace="")]
    public class ФайлДокументСвИПСвЛицензия1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ВидЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаНачЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОкончЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string СерЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] НаимЛицВидДеятField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] МестоДейстЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ЛицОргВыдЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЛицензияСвПриостЛиц1 СвПриостЛицField;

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
        public string ВидЛиц {
            get {
                return this.ВидЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидЛицField, value) != true)) {
                    this.ВидЛицField = value;
                    this.RaisePropertyChanged("ВидЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаЛиц {
            get {
                return this.ДатаЛицField;
            }
            set {
                if ((this.ДатаЛицField.Equals(value) != true)) {
                    this.ДатаЛицField = value;
                    this.RaisePropertyChanged("ДатаЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаНачЛиц {
            get {
                return this.ДатаНачЛицField;
            }
            set {
                if ((this.ДатаНачЛицField.Equals(value) != true)) {
                    this.ДатаНачЛицField = value;
                    this.RaisePropertyChanged("ДатаНачЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОкончЛиц {
            get {
                return this.ДатаОкончЛицField;
            }
            set {
                if ((this.ДатаОкончЛицField.Equals(value) != true)) {
                    this.ДатаОкончЛицField = value;
                    this.RaisePropertyChanged("ДатаОкончЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомЛиц {
            get {
                return this.НомЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.НомЛицField, value) != true)) {
                    this.НомЛицField = value;
                    this.RaisePropertyChanged("НомЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СерЛиц {
            get {
                return this.СерЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.СерЛицField, value) != true)) {
                    this.СерЛицField = value;
                    this.RaisePropertyChanged("СерЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public string[] НаимЛицВидДеят {
            get {
                return this.НаимЛицВидДеятField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимЛицВидДеятField, value) != true)) {
                    this.НаимЛицВидДеятField = value;
                    this.RaisePropertyChanged("НаимЛицВидДеят");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public string[] МестоДейстЛиц {
            get {
                return this.МестоДейстЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.МестоДейстЛицField, value) != true)) {
                    this.МестоДейстЛицField = value;
                    this.RaisePropertyChanged("МестоДейстЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public string ЛицОргВыдЛиц {
            get {
                return this.ЛицОргВыдЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.ЛицОргВыдЛицField, value) != true)) {
                    this.ЛицОргВыдЛицField = value;
                    this.RaisePropertyChanged("ЛицОргВыдЛиц");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public ГРНИПДатаТип1 ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=11)]
        public ФайлДокументСвИПСвЛицензияСвПриостЛиц1 СвПриостЛиц {
            get {
                return this.СвПриостЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПриостЛицField, value) != true)) {
                    this.СвПриостЛицField = value;
                    this.RaisePropertyChanged("СвПриостЛиц");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИП", Namespace="")]
    public class ФайлДокументСвИПСвЗапЕГРИП1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИдЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ВидЗапТип ВидЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегОргТип СвРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСведПредДок1[] СведПредДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСвид1[] СвСвидField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаИспрПред ГРНИПДатаИспрПредField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред ГРНИПДатаНедПредField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап1 СвСтатусЗапField;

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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ВидЗапТип ВидЗап {
            get {
                return this.ВидЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидЗапField, value) != true)) {
                    this.ВидЗапField = value;
                    this.RaisePropertyChanged("ВидЗап");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public СвРегОргТип СвРегОрг {
            get {
                return this.СвРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегОргField, value) != true)) {
                    this.СвРегОргField = value;
                    this.RaisePropertyChanged("СвРегОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public ФайлДокументСвИПСвЗапЕГРИПСведПредДок1[] СведПредДок {
            get {
                return this.СведПредДокField;
            }
            set {
                if ((object.ReferenceEquals(this.СведПредДокField, value) != true)) {
                    this.СведПредДокField = value;
                    this.RaisePropertyChanged("СведПредДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public ФайлДокументСвИПСвЗапЕГРИПСвСвид1[] СвСвид {
            get {
                return this.СвСвидField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСвидField, value) != true)) {
                    this.СвСвидField = value;
                    this.RaisePropertyChanged("СвСвид");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаИспрПред ГРНИПДатаИспрПред {
            get {
                return this.ГРНИПДатаИспрПредField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрПредField, value) != true)) {
                    this.ГРНИПДатаИспрПредField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспрПред");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред ГРНИПДатаНедПред {
            get {
                return this.ГРНИПДатаНедПредField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаНедПредField, value) != true)) {
                    this.ГРНИПДатаНедПредField = value;
                    this.RaisePropertyChanged("ГРНИПДатаНедПред");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап1 СвСтатусЗап {
            get {
                return this.СвСтатусЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСтатусЗапField, value) != true)) {
                    this.СвСтатусЗапField = value;
                    this.RaisePropertyChanged("СвСтатусЗап");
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
