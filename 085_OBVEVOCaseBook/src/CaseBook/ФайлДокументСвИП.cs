namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИП", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИП : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаВыпField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаОГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string иННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПКодВидИП кодВидИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимВидИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string оГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвАдрМЖ свАдрМЖField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвАдрЭлПочты свАдрЭлПочтыField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвГражд свГраждField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИП[] свЗапЕГРИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЛицензия[] свЛицензияField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвОКВЭД свОКВЭДField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвПравЖитРФ свПравЖитРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвПрекращ свПрекращField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегИП свРегИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегОрг свРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегПФ свРегПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегФСС свРегФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРожд свРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвСтатус свСтатусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвУдЛичнФЛ свУдЛичнФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвУчетНО свУчетНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвФЛ свФЛField;
        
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
                return this.датаВыпField;
            }
            set {
                if ((this.датаВыпField.Equals(value) != true)) {
                    this.датаВыпField = value;
                    this.RaisePropertyChanged("ДатаВып");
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
        public ФайлДокументСвИПКодВидИП КодВидИП {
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
        public ФайлДокументСвИПСвАдрМЖ СвАдрМЖ {
            get {
                return this.свАдрМЖField;
            }
            set {
                if ((object.ReferenceEquals(this.свАдрМЖField, value) != true)) {
                    this.свАдрМЖField = value;
                    this.RaisePropertyChanged("СвАдрМЖ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвАдрЭлПочты СвАдрЭлПочты {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвГражд СвГражд {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвЗапЕГРИП[] СвЗапЕГРИП {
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
        public ФайлДокументСвИПСвЛицензия[] СвЛицензия {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвОКВЭД СвОКВЭД {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвПравЖитРФ СвПравЖитРФ {
            get {
                return this.свПравЖитРФField;
            }
            set {
                if ((object.ReferenceEquals(this.свПравЖитРФField, value) != true)) {
                    this.свПравЖитРФField = value;
                    this.RaisePropertyChanged("СвПравЖитРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвПрекращ СвПрекращ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегИП СвРегИП {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегОрг СвРегОрг {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегПФ СвРегПФ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегФСС СвРегФСС {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРожд СвРожд {
            get {
                return this.свРождField;
            }
            set {
                if ((object.ReferenceEquals(this.свРождField, value) != true)) {
                    this.свРождField = value;
                    this.RaisePropertyChanged("СвРожд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвСтатус СвСтатус {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвУдЛичнФЛ СвУдЛичнФЛ {
            get {
                return this.свУдЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свУдЛичнФЛField, value) != true)) {
                    this.свУдЛичнФЛField = value;
                    this.RaisePropertyChanged("СвУдЛичнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвУчетНО СвУчетНО {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвФЛ СвФЛ {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
