namespace OBVEVO.CaseBook.CaseBook {
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрФЛ1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрИнЕГРЮЛТип1 адрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 адресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 доляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл1 лицоУпрНаслField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ1 свДовУпрФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ1 свДовУпрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] свНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] свОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип свРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 свФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип удЛичнФЛField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.адрМЖИнField;
            }
            set {
                if (!object.ReferenceEquals(this.адрМЖИнField, value)) {
                    this.адрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.адресМЖРФField;
            }
            set {
                if (!object.ReferenceEquals(this.адресМЖРФField, value)) {
                    this.адресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаПерв {
            get {
                return this.гРНДатаПервField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаПервField, value)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.доляУстКапField;
            }
            set {
                if (!object.ReferenceEquals(this.доляУстКапField, value)) {
                    this.доляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл1 ЛицоУпрНасл {
            get {
                return this.лицоУпрНаслField;
            }
            set {
                if (!object.ReferenceEquals(this.лицоУпрНаслField, value)) {
                    this.лицоУпрНаслField = value;
                    this.RaisePropertyChanged("ЛицоУпрНасл");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ1 СвДовУпрФЛ {
            get {
                return this.свДовУпрФЛField;
            }
            set {
                if (!object.ReferenceEquals(this.свДовУпрФЛField, value)) {
                    this.свДовУпрФЛField = value;
                    this.RaisePropertyChanged("СвДовУпрФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ1 СвДовУпрЮЛ {
            get {
                return this.свДовУпрЮЛField;
            }
            set {
                if (!object.ReferenceEquals(this.свДовУпрЮЛField, value)) {
                    this.свДовУпрЮЛField = value;
                    this.RaisePropertyChanged("СвДовУпрЮЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.свНедДанУчрField;
            }
            set {
                if (!object.ReferenceEquals(this.свНедДанУчрField, value)) {
                    this.свНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.свОбремField;
            }
            set {
                if (!object.ReferenceEquals(this.свОбремField, value)) {
                    this.свОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.свРождФЛField;
            }
            set {
                if (!object.ReferenceEquals(this.свРождФЛField, value)) {
                    this.свРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвФЛЕГРЮЛТип1 СвФЛ {
            get {
                return this.свФЛField;
            }
            set {
                if (!object.ReferenceEquals(this.свФЛField, value)) {
                    this.свФЛField = value;
                    this.RaisePropertyChanged("СвФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.удЛичнФЛField;
            }
            set {
                if (!object.ReferenceEquals(this.удЛичнФЛField, value)) {
                    this.удЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛИн", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛИн1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 доляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 наимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] свНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] свОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип1 свРегИнField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public ГРНДатаТип1 ГРНДатаПерв {
            get {
                return this.гРНДатаПервField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаПервField, value)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.доляУстКапField;
            }
            set {
                if (!object.ReferenceEquals(this.доляУстКапField, value)) {
                    this.доляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвЮЛЕГРЮЛТип1 НаимИННЮЛ {
            get {
                return this.наимИННЮЛField;
            }
            set {
                if (!object.ReferenceEquals(this.наимИННЮЛField, value)) {
                    this.наимИННЮЛField = value;
                    this.RaisePropertyChanged("НаимИННЮЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.свНедДанУчрField;
            }
            set {
                if (!object.ReferenceEquals(this.свНедДанУчрField, value)) {
                    this.свНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.свОбремField;
            }
            set {
                if (!object.ReferenceEquals(this.свОбремField, value)) {
                    this.свОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРегИнЮЛЕГРЮЛТип1 СвРегИн {
            get {
                return this.свРегИнField;
            }
            set {
                if (!object.ReferenceEquals(this.свРегИнField, value)) {
                    this.свРегИнField = value;
                    this.RaisePropertyChanged("СвРегИн");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛРос", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛРос1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 доляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 наимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] свНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] свОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1 свРегСтарыеField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public ГРНДатаТип1 ГРНДатаПерв {
            get {
                return this.гРНДатаПервField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаПервField, value)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.доляУстКапField;
            }
            set {
                if (!object.ReferenceEquals(this.доляУстКапField, value)) {
                    this.доляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвЮЛЕГРЮЛТип1 НаимИННЮЛ {
            get {
                return this.наимИННЮЛField;
            }
            set {
                if (!object.ReferenceEquals(this.наимИННЮЛField, value)) {
                    this.наимИННЮЛField = value;
                    this.RaisePropertyChanged("НаимИННЮЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.свНедДанУчрField;
            }
            set {
                if (!object.ReferenceEquals(this.свНедДанУчрField, value)) {
                    this.свНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.свОбремField;
            }
            set {
                if (!object.ReferenceEquals(this.свОбремField, value)) {
                    this.свОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1 СвРегСтарые {
            get {
                return this.свРегСтарыеField;
            }
            set {
                if (!object.ReferenceEquals(this.свРегСтарыеField, value)) {
                    this.свРегСтарыеField = value;
                    this.RaisePropertyChanged("СвРегСтарые");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимПИФField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаField, value)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаИспрField, value)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимПИФ {
            get {
                return this.наимПИФField;
            }
            set {
                if (!object.ReferenceEquals(this.наимПИФField, value)) {
                    this.наимПИФField = value;
                    this.RaisePropertyChanged("НаимПИФ");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 упрКомпПифField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public ГРНДатаТип1 ГРНДатаПерв {
            get {
                return this.гРНДатаПервField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаПервField, value)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвЮЛЕГРЮЛТип1 УпрКомпПиф {
            get {
                return this.упрКомпПифField;
            }
            set {
                if (!object.ReferenceEquals(this.упрКомпПифField, value)) {
                    this.упрКомпПифField = value;
                    this.RaisePropertyChanged("УпрКомпПиф");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНедДанУчрТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвНедДанУчрТип : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТипПризнНедДанУчр признНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 решСудНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string текстНедДанУчрField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаField, value)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаИспрField, value)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТипПризнНедДанУчр ПризнНедДанУчр {
            get {
                return this.признНедДанУчрField;
            }
            set {
                if (!this.признНедДанУчрField.Equals(value)) {
                    this.признНедДанУчрField = value;
                    this.RaisePropertyChanged("ПризнНедДанУчр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСудНедДанУчр {
            get {
                return this.решСудНедДанУчрField;
            }
            set {
                if (!object.ReferenceEquals(this.решСудНедДанУчрField, value)) {
                    this.решСудНедДанУчрField = value;
                    this.RaisePropertyChanged("РешСудНедДанУчр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстНедДанУчр {
            get {
                return this.текстНедДанУчрField;
            }
            set {
                if (!object.ReferenceEquals(this.текстНедДанУчрField, value)) {
                    this.текстНедДанУчрField = value;
                    this.RaisePropertyChanged("ТекстНедДанУчр");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОбремТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвОбремТип1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТипВидОбрем1 видОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 решСудField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТипСвЗалогДержФЛ1 свЗалогДержФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТипСвЗалогДержЮЛ1 свЗалогДержЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string срокОбремененияField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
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
        public СвОбремТипВидОбрем1 ВидОбрем {
            get {
                return this.видОбремField;
            }
            set {
                if (!this.видОбремField.Equals(value)) {
                    this.видОбремField = value;
                    this.RaisePropertyChanged("ВидОбрем");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаField, value)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if (!object.ReferenceEquals(this.гРНДатаИспрField, value)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСуд {
            get {
                return this.решСудField;
            }
            set {
                if (!object.ReferenceEquals(this.решСудField, value)) {
                    this.решСудField = value;
                    this.RaisePropertyChanged("РешСуд");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТипСвЗалогДержФЛ1 СвЗалогДержФЛ {
            get {
                return this.свЗалогДержФЛField;
            }
            set {
                if (!object.ReferenceEquals(this.свЗалогДержФЛField, value)) {
                    this.свЗалогДержФЛField = value;
                    this.RaisePropertyChanged("СвЗалогДержФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТипСвЗалогДержЮЛ1 СвЗалогДержЮЛ {
            get {
                return this.свЗалогДержЮЛField;
            }
            set {
                if (!object.ReferenceEquals(this.свЗалогДержЮЛField, value)) {
                    this.свЗалогДержЮЛField = value;
                    this.RaisePropertyChanged("СвЗалогДержЮЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СрокОбременения {
            get {
                return this.срокОбремененияField;
            }
            set {
                if (!object.ReferenceEquals(this.срокОбремененияField, value)) {
                    this.срокОбремененияField = value;
                    this.RaisePropertyChanged("СрокОбременения");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if (propertyChanged != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
