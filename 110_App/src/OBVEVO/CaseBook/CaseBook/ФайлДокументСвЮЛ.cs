namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Eg" +
        "rul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаВыпField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КППField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодОПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ПолнНаимОПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдрЭлПочты1 СвАдрЭлПочтыField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдресЮЛ1 СвАдресЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвДержРеестрАО1 СвДержРеестрАОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 СвДоляОООField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛ1[] СвЗапЕГРЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвКФХПредш1[] СвКФХПредшField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвКФХПреем1 СвКФХПреемField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЛицензия1[] СвЛицензияField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвНаимЮЛ1 СвНаимЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвОКВЭД1 СвОКВЭДField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвОбрЮЛ1 СвОбрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПодразд1 СвПодраздField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПредш1[] СвПредшField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПреем1[] СвПреемField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПрекрЮЛ1 СвПрекрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегОрг1 СвРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегПФ1 СвРегПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегФСС1 СвРегФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеорг1[] СвРеоргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвСтатус1[] СвСтатусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвТипУстав СвТипУставField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОрг1[] СвУпрОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУстКап1 СвУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчетНО1 СвУчетНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредит1 СвУчредитField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛ1[] СведДолжнФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСпрОПФ1 СпрОПФField;
        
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
        public System.Nullable<System.DateTime> ДатаВып {
            get {
                return this.ДатаВыпField;
            }
            set {
                if ((this.ДатаВыпField.Equals(value) != true)) {
                    this.ДатаВыпField = value;
                    this.RaisePropertyChanged("ДатаВып");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОГРН {
            get {
                return this.ДатаОГРНField;
            }
            set {
                if ((this.ДатаОГРНField.Equals(value) != true)) {
                    this.ДатаОГРНField = value;
                    this.RaisePropertyChanged("ДатаОГРН");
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
        public string КодОПФ {
            get {
                return this.КодОПФField;
            }
            set {
                if ((object.ReferenceEquals(this.КодОПФField, value) != true)) {
                    this.КодОПФField = value;
                    this.RaisePropertyChanged("КодОПФ");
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
        public string ПолнНаимОПФ {
            get {
                return this.ПолнНаимОПФField;
            }
            set {
                if ((object.ReferenceEquals(this.ПолнНаимОПФField, value) != true)) {
                    this.ПолнНаимОПФField = value;
                    this.RaisePropertyChanged("ПолнНаимОПФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвАдрЭлПочты1 СвАдрЭлПочты {
            get {
                return this.СвАдрЭлПочтыField;
            }
            set {
                if ((object.ReferenceEquals(this.СвАдрЭлПочтыField, value) != true)) {
                    this.СвАдрЭлПочтыField = value;
                    this.RaisePropertyChanged("СвАдрЭлПочты");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвАдресЮЛ1 СвАдресЮЛ {
            get {
                return this.СвАдресЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвАдресЮЛField, value) != true)) {
                    this.СвАдресЮЛField = value;
                    this.RaisePropertyChanged("СвАдресЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвДержРеестрАО1 СвДержРеестрАО {
            get {
                return this.СвДержРеестрАОField;
            }
            set {
                if ((object.ReferenceEquals(this.СвДержРеестрАОField, value) != true)) {
                    this.СвДержРеестрАОField = value;
                    this.RaisePropertyChanged("СвДержРеестрАО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДоляУстКапЕГРЮЛТип1 СвДоляООО {
            get {
                return this.СвДоляОООField;
            }
            set {
                if ((object.ReferenceEquals(this.СвДоляОООField, value) != true)) {
                    this.СвДоляОООField = value;
                    this.RaisePropertyChanged("СвДоляООО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛ1[] СвЗапЕГРЮЛ {
            get {
                return this.СвЗапЕГРЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвЗапЕГРЮЛField, value) != true)) {
                    this.СвЗапЕГРЮЛField = value;
                    this.RaisePropertyChanged("СвЗапЕГРЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвКФХПредш1[] СвКФХПредш {
            get {
                return this.СвКФХПредшField;
            }
            set {
                if ((object.ReferenceEquals(this.СвКФХПредшField, value) != true)) {
                    this.СвКФХПредшField = value;
                    this.RaisePropertyChanged("СвКФХПредш");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвКФХПреем1 СвКФХПреем {
            get {
                return this.СвКФХПреемField;
            }
            set {
                if ((object.ReferenceEquals(this.СвКФХПреемField, value) != true)) {
                    this.СвКФХПреемField = value;
                    this.RaisePropertyChanged("СвКФХПреем");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЛицензия1[] СвЛицензия {
            get {
                return this.СвЛицензияField;
            }
            set {
                if ((object.ReferenceEquals(this.СвЛицензияField, value) != true)) {
                    this.СвЛицензияField = value;
                    this.RaisePropertyChanged("СвЛицензия");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвНаимЮЛ1 СвНаимЮЛ {
            get {
                return this.СвНаимЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНаимЮЛField, value) != true)) {
                    this.СвНаимЮЛField = value;
                    this.RaisePropertyChanged("СвНаимЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвОКВЭД1 СвОКВЭД {
            get {
                return this.СвОКВЭДField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОКВЭДField, value) != true)) {
                    this.СвОКВЭДField = value;
                    this.RaisePropertyChanged("СвОКВЭД");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвОбрЮЛ1 СвОбрЮЛ {
            get {
                return this.СвОбрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбрЮЛField, value) != true)) {
                    this.СвОбрЮЛField = value;
                    this.RaisePropertyChanged("СвОбрЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПодразд1 СвПодразд {
            get {
                return this.СвПодраздField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПодраздField, value) != true)) {
                    this.СвПодраздField = value;
                    this.RaisePropertyChanged("СвПодразд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПредш1[] СвПредш {
            get {
                return this.СвПредшField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПредшField, value) != true)) {
                    this.СвПредшField = value;
                    this.RaisePropertyChanged("СвПредш");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПреем1[] СвПреем {
            get {
                return this.СвПреемField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПреемField, value) != true)) {
                    this.СвПреемField = value;
                    this.RaisePropertyChanged("СвПреем");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПрекрЮЛ1 СвПрекрЮЛ {
            get {
                return this.СвПрекрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПрекрЮЛField, value) != true)) {
                    this.СвПрекрЮЛField = value;
                    this.RaisePropertyChanged("СвПрекрЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРегОрг1 СвРегОрг {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРегПФ1 СвРегПФ {
            get {
                return this.СвРегПФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегПФField, value) != true)) {
                    this.СвРегПФField = value;
                    this.RaisePropertyChanged("СвРегПФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРегФСС1 СвРегФСС {
            get {
                return this.СвРегФССField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегФССField, value) != true)) {
                    this.СвРегФССField = value;
                    this.RaisePropertyChanged("СвРегФСС");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРеорг1[] СвРеорг {
            get {
                return this.СвРеоргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРеоргField, value) != true)) {
                    this.СвРеоргField = value;
                    this.RaisePropertyChanged("СвРеорг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвСтатус1[] СвСтатус {
            get {
                return this.СвСтатусField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСтатусField, value) != true)) {
                    this.СвСтатусField = value;
                    this.RaisePropertyChanged("СвСтатус");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвТипУстав СвТипУстав {
            get {
                return this.СвТипУставField;
            }
            set {
                if ((object.ReferenceEquals(this.СвТипУставField, value) != true)) {
                    this.СвТипУставField = value;
                    this.RaisePropertyChanged("СвТипУстав");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУпрОрг1[] СвУпрОрг {
            get {
                return this.СвУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУпрОргField, value) != true)) {
                    this.СвУпрОргField = value;
                    this.RaisePropertyChanged("СвУпрОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУстКап1 СвУстКап {
            get {
                return this.СвУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУстКапField, value) != true)) {
                    this.СвУстКапField = value;
                    this.RaisePropertyChanged("СвУстКап");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчетНО1 СвУчетНО {
            get {
                return this.СвУчетНОField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУчетНОField, value) != true)) {
                    this.СвУчетНОField = value;
                    this.RaisePropertyChanged("СвУчетНО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредит1 СвУчредит {
            get {
                return this.СвУчредитField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУчредитField, value) != true)) {
                    this.СвУчредитField = value;
                    this.RaisePropertyChanged("СвУчредит");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСведДолжнФЛ1[] СведДолжнФЛ {
            get {
                return this.СведДолжнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СведДолжнФЛField, value) != true)) {
                    this.СведДолжнФЛField = value;
                    this.RaisePropertyChanged("СведДолжнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСпрОПФ1 СпрОПФ {
            get {
                return this.СпрОПФField;
            }
            set {
                if ((this.СпрОПФField.Equals(value) != true)) {
                    this.СпрОПФField = value;
                    this.RaisePropertyChanged("СпрОПФ");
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
    
    /// <summary>
    /// Адрес электронной почты
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвАдрЭлПочты", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Eg" +
        "rul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвАдрЭлПочты1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EmailField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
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
        public string Email {
            get {
                return this.EmailField;
            }
            set {
                if ((object.ReferenceEquals(this.EmailField, value) != true)) {
                    this.EmailField = value;
                    this.RaisePropertyChanged("Email");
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Адрес юридического лица
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвАдресЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Eg" +
        "rul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвАдресЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 АдресРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛ[] СвНедАдресЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдресЮЛСвРешИзмМН СвРешИзмМНField;
        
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
        public АдрРФЕГРЮЛТип1 АдресРФ {
            get {
                return this.АдресРФField;
            }
            set {
                if ((object.ReferenceEquals(this.АдресРФField, value) != true)) {
                    this.АдресРФField = value;
                    this.RaisePropertyChanged("АдресРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛ[] СвНедАдресЮЛ {
            get {
                return this.СвНедАдресЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедАдресЮЛField, value) != true)) {
                    this.СвНедАдресЮЛField = value;
                    this.RaisePropertyChanged("СвНедАдресЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвАдресЮЛСвРешИзмМН СвРешИзмМН {
            get {
                return this.СвРешИзмМНField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРешИзмМНField, value) != true)) {
                    this.СвРешИзмМНField = value;
                    this.RaisePropertyChanged("СвРешИзмМН");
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
    
    /// <summary>
    /// Сведения о ведении реестра владельцев ценных бумаг акционерного общества
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвДержРеестрАО", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Eg" +
        "rul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвДержРеестрАО1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 ДержРеестрАОField;
        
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
        public ГРНДатаТип1 ГРНДатаПерв {
            get {
                return this.ГРНДатаПервField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаПервField, value) != true)) {
                    this.ГРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвЮЛЕГРЮЛТип1 ДержРеестрАО {
            get {
                return this.ДержРеестрАОField;
            }
            set {
                if ((object.ReferenceEquals(this.ДержРеестрАОField, value) != true)) {
                    this.ДержРеестрАОField = value;
                    this.RaisePropertyChanged("ДержРеестрАО");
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
    
    /// <summary>
    /// Информация о доле участника в уставном капитале
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ДоляУстКапЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Eg" +
        "rul")]
    [System.SerializableAttribute()]
    public class ДоляУстКапЕГРЮЛТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal НоминСтоимField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТипРазмерДоли1 РазмерДолиField;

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
        public decimal НоминСтоим {
            get {
                return this.НоминСтоимField;
            }
            set {
                if ((this.НоминСтоимField.Equals(value) != true)) {
                    this.НоминСтоимField = value;
                    this.RaisePropertyChanged("НоминСтоим");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДоляУстКапЕГРЮЛТипРазмерДоли1 РазмерДоли {
            get {
                return this.РазмерДолиField;
            }
            set {
                if ((object.ReferenceEquals(this.РазмерДолиField, value) != true)) {
                    this.РазмерДолиField = value;
                    this.RaisePropertyChanged("РазмерДоли");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвКФХПреем", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Eg" +
        "rul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвКФХПреем1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 СвФЛField;

        /// <summary>
        /// Дополнительные данные, которые могут присутствовать в сериализованном объекте.
        /// </summary>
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
