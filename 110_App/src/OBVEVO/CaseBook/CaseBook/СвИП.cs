namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвИП", Namespace="")]
    public class СвИП : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime датаВыпField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime датаОГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string иННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПКодВидИП1 кодВидИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимВидИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string оГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвФЛ1 свФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвГражд1 свГраждField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвАдрЭлПочты1 свАдрЭлПочтыField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегИП1 свРегИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегОрг1 свРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвСтатус1 свСтатусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвПрекращ1 свПрекращField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвУчетНО1 свУчетНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегПФ1 свРегПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегФСС1 свРегФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвОКВЭД1 свОКВЭДField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЛицензия1[] свЛицензияField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИП1[] свЗапЕГРИПField;
        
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
        public ФайлДокументСвИПКодВидИП1 КодВидИП {
            get {
                return this.кодВидИПField;
            }
            set {
                if ((this.кодВидИПField.Equals(value) != true)) {
                    this.кодВидИПField = value;
                    this.RaisePropertyChanged("КодВидИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимВидИП {
            get {
                return this.наимВидИПField;
            }
            set {
                if ((object.ReferenceEquals(this.наимВидИПField, value) != true)) {
                    this.наимВидИПField = value;
                    this.RaisePropertyChanged("НаимВидИП");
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
        public System.DateTime ДатаОГРНИП {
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
        public string ИННФЛ {
            get {
                return this.иННФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.иННФЛField, value) != true)) {
                    this.иННФЛField = value;
                    this.RaisePropertyChanged("ИННФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвФЛ1 СвФЛ {
            get {
                return this.свФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свФЛField, value) != true)) {
                    this.свФЛField = value;
                    this.RaisePropertyChanged("СвФЛ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public ФайлДокументСвИПСвГражд1 СвГражд {
            get {
                return this.свГраждField;
            }
            set {
                if ((object.ReferenceEquals(this.свГраждField, value) != true)) {
                    this.свГраждField = value;
                    this.RaisePropertyChanged("СвГражд");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public ФайлДокументСвИПСвАдрЭлПочты1 СвАдрЭлПочты {
            get {
                return this.свАдрЭлПочтыField;
            }
            set {
                if ((object.ReferenceEquals(this.свАдрЭлПочтыField, value) != true)) {
                    this.свАдрЭлПочтыField = value;
                    this.RaisePropertyChanged("СвАдрЭлПочты");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public ФайлДокументСвИПСвРегИП1 СвРегИП {
            get {
                return this.свРегИПField;
            }
            set {
                if ((object.ReferenceEquals(this.свРегИПField, value) != true)) {
                    this.свРегИПField = value;
                    this.RaisePropertyChanged("СвРегИП");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public ФайлДокументСвИПСвРегОрг1 СвРегОрг {
            get {
                return this.свРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.свРегОргField, value) != true)) {
                    this.свРегОргField = value;
                    this.RaisePropertyChanged("СвРегОрг");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=11)]
        public ФайлДокументСвИПСвСтатус1 СвСтатус {
            get {
                return this.свСтатусField;
            }
            set {
                if ((object.ReferenceEquals(this.свСтатусField, value) != true)) {
                    this.свСтатусField = value;
                    this.RaisePropertyChanged("СвСтатус");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=12)]
        public ФайлДокументСвИПСвПрекращ1 СвПрекращ {
            get {
                return this.свПрекращField;
            }
            set {
                if ((object.ReferenceEquals(this.свПрекращField, value) != true)) {
                    this.свПрекращField = value;
                    this.RaisePropertyChanged("СвПрекращ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=13)]
        public ФайлДокументСвИПСвУчетНО1 СвУчетНО {
            get {
                return this.свУчетНОField;
            }
            set {
                if ((object.ReferenceEquals(this.свУчетНОField, value) != true)) {
                    this.свУчетНОField = value;
                    this.RaisePropertyChanged("СвУчетНО");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=14)]
        public ФайлДокументСвИПСвРегПФ1 СвРегПФ {
            get {
                return this.свРегПФField;
            }
            set {
                if ((object.ReferenceEquals(this.свРегПФField, value) != true)) {
                    this.свРегПФField = value;
                    this.RaisePropertyChanged("СвРегПФ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=15)]
        public ФайлДокументСвИПСвРегФСС1 СвРегФСС {
            get {
                return this.свРегФССField;
            }
            set {
                if ((object.ReferenceEquals(this.свРегФССField, value) != true)) {
                    this.свРегФССField = value;
                    this.RaisePropertyChanged("СвРегФСС");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=16)]
        public ФайлДокументСвИПСвОКВЭД1 СвОКВЭД {
            get {
                return this.свОКВЭДField;
            }
            set {
                if ((object.ReferenceEquals(this.свОКВЭДField, value) != true)) {
                    this.свОКВЭДField = value;
                    this.RaisePropertyChanged("СвОКВЭД");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=17)]
        public ФайлДокументСвИПСвЛицензия1[] СвЛицензия {
            get {
                return this.свЛицензияField;
            }
            set {
                if ((object.ReferenceEquals(this.свЛицензияField, value) != true)) {
                    this.свЛицензияField = value;
                    this.RaisePropertyChanged("СвЛицензия");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=18)]
        public ФайлДокументСвИПСвЗапЕГРИП1[] СвЗапЕГРИП {
            get {
                return this.свЗапЕГРИПField;
            }
            set {
                if ((object.ReferenceEquals(this.свЗапЕГРИПField, value) != true)) {
                    this.свЗапЕГРИПField = value;
                    this.RaisePropertyChanged("СвЗапЕГРИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаВып {
            get {
                return this.датаВыпField;
            }
            set {
                if ((this.датаВыпField.Equals(value) != true)) {
                    this.датаВыпField = value;
                    this.RaisePropertyChanged("ДатаВып");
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
