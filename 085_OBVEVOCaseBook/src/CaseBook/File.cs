namespace OBVEVO.CaseBook.CaseBook {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [DebuggerStepThrough()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРегОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРегОрг1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string АдрРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимНОField;
        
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
        public string АдрРО {
            get {
                return this.АдрРОField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрРОField, value) != true)) {
                    this.АдрРОField = value;
                    this.RaisePropertyChanged("АдрРО");
                }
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
        public string КодНО {
            get {
                return this.КодНОField;
            }
            set {
                if ((object.ReferenceEquals(this.КодНОField, value) != true)) {
                    this.КодНОField = value;
                    this.RaisePropertyChanged("КодНО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимНО {
            get {
                return this.НаимНОField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимНОField, value) != true)) {
                    this.НаимНОField = value;
                    this.RaisePropertyChanged("НаимНО");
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
    [DebuggerStepThrough()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРегПФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРегПФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегПФСвОргПФ1 СвОргПФField;
        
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
                return this.ГРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true)) {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРег {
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
        public ФайлДокументСвЮЛСвРегПФСвОргПФ1 СвОргПФ {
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
    [DebuggerStepThrough()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРегФСС", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРегФСС1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегФСССвОргФСС1 СвОргФССField;
        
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
                return this.ГРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true)) {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРег {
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
        public ФайлДокументСвЮЛСвРегФСССвОргФСС1 СвОргФСС {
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
    [DebuggerStepThrough()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвТипУстав", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвТипУстав : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвТипУставСвНПАУтвТУ СвНПАУтвТУField;
        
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
                return this.ГРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true)) {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвТипУставСвНПАУтвТУ СвНПАУтвТУ {
            get {
                return this.СвНПАУтвТУField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНПАУтвТУField, value) != true)) {
                    this.СвНПАУтвТУField = value;
                    this.RaisePropertyChanged("СвНПАУтвТУ");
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
    [DebuggerStepThrough()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУстКап", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУстКап1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДробьТип1 ДоляРубляField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУстКапНаимВидКап1 НаимВидКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУстКапСведУмУК1 СведУмУКField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal СумКапField;
        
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
                return this.ГРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true)) {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДробьТип1 ДоляРубля {
            get {
                return this.ДоляРубляField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляРубляField, value) != true)) {
                    this.ДоляРубляField = value;
                    this.RaisePropertyChanged("ДоляРубля");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУстКапНаимВидКап1 НаимВидКап {
            get {
                return this.НаимВидКапField;
            }
            set {
                if ((this.НаимВидКапField.Equals(value) != true)) {
                    this.НаимВидКапField = value;
                    this.RaisePropertyChanged("НаимВидКап");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУстКапСведУмУК1 СведУмУК {
            get {
                return this.СведУмУКField;
            }
            set {
                if ((object.ReferenceEquals(this.СведУмУКField, value) != true)) {
                    this.СведУмУКField = value;
                    this.RaisePropertyChanged("СведУмУК");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal СумКап {
            get {
                return this.СумКапField;
            }
            set {
                if ((this.СумКапField.Equals(value) != true)) {
                    this.СумКапField = value;
                    this.RaisePropertyChanged("СумКап");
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
    [DebuggerStepThrough()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчетНО", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчетНО1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаПостУчField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КППField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНОТип1 СвНОField;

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
                return this.ГРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true)) {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаПостУч {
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
        public string КПП {
            get {
                return this.КППField;
            }
            set {
                if ((object.ReferenceEquals(this.КППField, value) != true)) {
                    this.КППField = value;
                    this.RaisePropertyChanged("КПП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНОТип1 СвНО {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
