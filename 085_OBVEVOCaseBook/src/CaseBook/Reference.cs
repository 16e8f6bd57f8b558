namespace OBVEVO.CaseBook.CaseBook {
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FnsExcerptRequestV2", Namespace="")]
    public class FnsExcerptRequestV2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string innField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ogrnField;

        /// <remarks/>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Inn {
            get {
                return this.innField;
            }
            set {
                if ((object.ReferenceEquals(this.innField, value) != true)) {
                    this.innField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Ogrn {
            get {
                return this.ogrnField;
            }
            set {
                if ((object.ReferenceEquals(this.ogrnField, value) != true)) {
                    this.ogrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }
        
        /// <remarks/>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <remarks/>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвЮЛ", Namespace="")]
    public class СвЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаВыпField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КПППField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодОПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ПолнНаимОПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСпрОПФ СпрОПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвНаимЮЛ СвНаимЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдресЮЛ СвАдресЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдрЭлПочты СвАдрЭлПочтыField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвОбрЮЛ СвОбрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегОрг СвРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвСтатус[] СвСтатусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПрекрЮЛ СвПрекрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчетНО СвУчетНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегПФ СвРегПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегФСС СвРегФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУстКап СвУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОрг[] СвУпрОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛ[] СведДолжнФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредит СвУчредитField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип СвДоляОООField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвДержРеестрАО СвДержРеестрАОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвОКВЭД СвОКВЭДField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЛицензия[] СвЛицензияField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПодразд СвПодразделField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеорг[] СвРеоргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПредш[] СвПредшField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвКФХПредш[] СвКФХПредшField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПреем[] СвПреемField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвКФХПреем СвКФХПреемField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛ[] СвЗапЕГРЮЛField;

        /// <remarks/>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаВып {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаОГРН {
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
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КПП {
            get {
                return this.КПППField;
            }
            set {
                if ((object.ReferenceEquals(this.КПППField, value) != true)) {
                    this.КПППField = value;
                    this.RaisePropertyChanged("КПП");
                }
            }
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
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
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСпрОПФ СпрОПФ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public ФайлДокументСвЮЛСвНаимЮЛ СвНаимЮЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public ФайлДокументСвЮЛСвАдресЮЛ СвАдресЮЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public ФайлДокументСвЮЛСвАдрЭлПочты СвАдрЭлПочты {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=11)]
        public ФайлДокументСвЮЛСвОбрЮЛ СвОбрЮЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=12)]
        public ФайлДокументСвЮЛСвРегОрг СвРегОрг {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=13)]
        public ФайлДокументСвЮЛСвСтатус[] СвСтатус {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=14)]
        public ФайлДокументСвЮЛСвПрекрЮЛ СвПрекрЮЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=15)]
        public ФайлДокументСвЮЛСвУчетНО СвУчетНО {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=16)]
        public ФайлДокументСвЮЛСвРегПФ СвРегПФ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=17)]
        public ФайлДокументСвЮЛСвРегФСС СвРегФСС {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=18)]
        public ФайлДокументСвЮЛСвУстКап СвУстКап {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=19)]
        public ФайлДокументСвЮЛСвУпрОрг[] СвУпрОрг {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=20)]
        public ФайлДокументСвЮЛСведДолжнФЛ[] СведДолжнФЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=21)]
        public ФайлДокументСвЮЛСвУчредит СвУчредит {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=22)]
        public ДоляУстКапЕГРЮЛТип СвДоляООО {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=23)]
        public ФайлДокументСвЮЛСвДержРеестрАО СвДержРеестрАО {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=24)]
        public ФайлДокументСвЮЛСвОКВЭД СвОКВЭД {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=25)]
        public ФайлДокументСвЮЛСвЛицензия[] СвЛицензия {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=26)]
        public ФайлДокументСвЮЛСвПодразд СвПодразд {
            get {
                return this.СвПодразделField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПодразделField, value) != true)) {
                    this.СвПодразделField = value;
                    this.RaisePropertyChanged("СвПодразд");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=27)]
        public ФайлДокументСвЮЛСвРеорг[] СвРеорг {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=28)]
        public ФайлДокументСвЮЛСвПредш[] СвПредш {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=29)]
        public ФайлДокументСвЮЛСвКФХПредш[] СвКФХПредш {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=30)]
        public ФайлДокументСвЮЛСвПреем[] СвПреем {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=31)]
        public ФайлДокументСвЮЛСвКФХПреем СвКФХПреем {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=32)]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛ[] СвЗапЕГРЮЛ {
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
        
        /// <remarks/>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <remarks/>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвНаимЮЛ", Namespace="")]
    public class ФайлДокументСвЮЛСвНаимЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛПолнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛСокрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаИсправField;

        /// <remarks/>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимЮЛСокр {
            get {
                return this.НаимЮЛСокрField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимЮЛСокрField, value) != true)) {
                    this.НаимЮЛСокрField = value;
                    this.RaisePropertyChanged("НаимЮЛСокр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public ГРНДатаТип ГРНДата {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНДатаТип ГРНДатаИспр {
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
        
        /// <remarks/>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <remarks/>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвАдресЮЛ", Namespace="")]
    public class ФайлДокументСвЮЛСвАдресЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип Item1Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛ[] Item4Field;

        /// <remarks/>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public АдрРФЕГРЮЛТип АдресРФ {
            get {
                return this.Item1Field;
            }
            set {
                if ((object.ReferenceEquals(this.Item1Field, value) != true)) {
                    this.Item1Field = value;
                    this.RaisePropertyChanged("АдресРФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛ[] СведОтсутАдресЮЛ {
            get {
                return this.Item4Field;
            }
            set {
                if ((object.ReferenceEquals(this.Item4Field, value) != true)) {
                    this.Item4Field = value;
                    this.RaisePropertyChanged("СведОтсутАдресЮЛ");
                }
            }
        }
        
        /// <remarks/>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <remarks/>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвАдрЭлПочты", Namespace="")]
    public class ФайлДокументСвЮЛСвАдрЭлПочты : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EmailField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаИсправField;

        /// <remarks/>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип ГРНДата {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип ГРНДатаИспр {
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
        
        /// <remarks/>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <remarks/>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
