namespace OBVEVO.CaseBook.CaseBook {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОбремТипСвЗалогДержФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class СвОбремТипСвЗалогДержФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвНотУдДогЗалТип1 СвНотУдДогЗалField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;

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
        public OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.АдрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true)) {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.АдресМЖРФField;
            }
            set {
                if ((object.ReferenceEquals(this.АдресМЖРФField, value) != true)) {
                    this.АдресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвНотУдДогЗалТип1 СвНотУдДогЗал {
            get {
                return this.СвНотУдДогЗалField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНотУдДогЗалField, value) != true)) {
                    this.СвНотУдДогЗалField = value;
                    this.RaisePropertyChanged("СвНотУдДогЗал");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.СвРождФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРождФЛField, value) != true)) {
                    this.СвРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.УдЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.УдЛичнФЛField, value) != true)) {
                    this.УдЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОбремТипСвЗалогДержЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class СвОбремТипСвЗалогДержЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвЮЛЕГРЮЛТип1 НаимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвНотУдДогЗалТип1 СвНотУдДогЗалField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвРегИнЮЛЕГРЮЛТип1 СвРегИнField;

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
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвЮЛЕГРЮЛТип1 НаимИННЮЛ {
            get {
                return this.НаимИННЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимИННЮЛField, value) != true)) {
                    this.НаимИННЮЛField = value;
                    this.RaisePropertyChanged("НаимИННЮЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвНотУдДогЗалТип1 СвНотУдДогЗал {
            get {
                return this.СвНотУдДогЗалField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНотУдДогЗалField, value) != true)) {
                    this.СвНотУдДогЗалField = value;
                    this.RaisePropertyChanged("СвНотУдДогЗал");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвРегИнЮЛЕГРЮЛТип1 СвРегИн {
            get {
                return this.СвРегИнField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегИнField, value) != true)) {
                    this.СвРегИнField = value;
                    this.RaisePropertyChanged("СвРегИн");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНотУдДогЗалТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class СвНотУдДогЗалТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомерField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвНотариусField;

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
        public System.Nullable<System.DateTime> Дата {
            get {
                return this.ДатаField;
            }
            set {
                if ((this.ДатаField.Equals(value) != true)) {
                    this.ДатаField = value;
                    this.RaisePropertyChanged("Дата");
                }
            }
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвНотариус {
            get {
                return this.СвНотариусField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНотариусField, value) != true)) {
                    this.СвНотариусField = value;
                    this.RaisePropertyChanged("СвНотариус");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодРегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчрКодУчрРФСубМО1 КодУчрРФСубМОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимМОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимРегионField;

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
        public string КодРегион {
            get {
                return this.КодРегионField;
            }
            set {
                if ((object.ReferenceEquals(this.КодРегионField, value) != true)) {
                    this.КодРегионField = value;
                    this.RaisePropertyChanged("КодРегион");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчрКодУчрРФСубМО1 КодУчрРФСубМО {
            get {
                return this.КодУчрРФСубМОField;
            }
            set {
                if ((this.КодУчрРФСубМОField.Equals(value) != true)) {
                    this.КодУчрРФСубМОField = value;
                    this.RaisePropertyChanged("КодУчрРФСубМО");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимМО {
            get {
                return this.НаимМОField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимМОField, value) != true)) {
                    this.НаимМОField = value;
                    this.RaisePropertyChanged("НаимМО");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРегион {
            get {
                return this.НаимРегионField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимРегионField, value) != true)) {
                    this.НаимРегионField = value;
                    this.RaisePropertyChanged("НаимРегион");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвЮЛЕГРЮЛТип1 НаимИННЮЛField;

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
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвЮЛЕГРЮЛТип1 НаимИННЮЛ {
            get {
                return this.НаимИННЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимИННЮЛField, value) != true)) {
                    this.НаимИННЮЛField = value;
                    this.RaisePropertyChanged("НаимИННЮЛ");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;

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
        public OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.АдрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true)) {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.АдресМЖРФField;
            }
            set {
                if ((object.ReferenceEquals(this.АдресМЖРФField, value) != true)) {
                    this.АдресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.СвРождФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРождФЛField, value) != true)) {
                    this.СвРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.УдЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.УдЛичнФЛField, value) != true)) {
                    this.УдЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОткрНаслField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;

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
        public OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.АдрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true)) {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.АдресМЖРФField;
            }
            set {
                if ((object.ReferenceEquals(this.АдресМЖРФField, value) != true)) {
                    this.АдресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОткрНасл {
            get {
                return this.ДатаОткрНаслField;
            }
            set {
                if ((this.ДатаОткрНаслField.Equals(value) != true)) {
                    this.ДатаОткрНаслField = value;
                    this.RaisePropertyChanged("ДатаОткрНасл");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.СвРождФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРождФЛField, value) != true)) {
                    this.СвРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.УдЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.УдЛичнФЛField, value) != true)) {
                    this.УдЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;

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
        public OBVEVO.CaseBook.CaseBook.АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.АдрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true)) {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.АдресМЖРФField;
            }
            set {
                if ((object.ReferenceEquals(this.АдресМЖРФField, value) != true)) {
                    this.АдресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.СвРождФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРождФЛField, value) != true)) {
                    this.СвРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвФЛЕГРЮЛТип1 СвФЛ {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.УдЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.УдЛичнФЛField, value) != true)) {
                    this.УдЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.СвЮЛЕГРЮЛТип1 НаимИННДовУпрField;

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
        public OBVEVO.CaseBook.CaseBook.ГРНДатаТип1 ГРНДатаПерв {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.СвЮЛЕГРЮЛТип1 НаимИННДовУпр {
            get {
                return this.НаимИННДовУпрField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимИННДовУпрField, value) != true)) {
                    this.НаимИННДовУпрField = value;
                    this.RaisePropertyChanged("НаимИННДовУпр");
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
