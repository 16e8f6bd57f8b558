namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвПреем", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвПреем1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛПолнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг1 СвЮЛсложнРеоргField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг1 СвЮЛсложнРеорг {
            get {
                return this.СвЮЛсложнРеоргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвЮЛсложнРеоргField, value) != true)) {
                    this.СвЮЛсложнРеоргField = value;
                    this.RaisePropertyChanged("СвЮЛсложнРеорг");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРеорг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвРеорг1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1[] ГРНДатаИзмСостРеоргЮЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ1[] СвРеоргЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвСтатус1 СвСтатусField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ГРНДатаТип1[] ГРНДатаИзмСостРеоргЮЛ {
            get {
                return this.ГРНДатаИзмСостРеоргЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИзмСостРеоргЮЛField, value) != true)) {
                    this.ГРНДатаИзмСостРеоргЮЛField = value;
                    this.RaisePropertyChanged("ГРНДатаИзмСостРеоргЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ1[] СвРеоргЮЛ {
            get {
                return this.СвРеоргЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРеоргЮЛField, value) != true)) {
                    this.СвРеоргЮЛField = value;
                    this.RaisePropertyChanged("СвРеоргЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвРеоргСвСтатус1 СвСтатус {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвСтатус", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвСтатус1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ1 СвРешИсклЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвСтатусСвСтатус1 СвСтатусField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ1 СвРешИсклЮЛ {
            get {
                return this.СвРешИсклЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРешИсклЮЛField, value) != true)) {
                    this.СвРешИсклЮЛField = value;
                    this.RaisePropertyChanged("СвРешИсклЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвСтатусСвСтатус1 СвСтатус {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСвУпрОрг1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 НаимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргПредИнЮЛ1 ПредИнЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 СвАдрРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг[] СвНедДанУпрОргField;
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип1 СвНомТелField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргСвПредЮЛ1 СвПредЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип1 СвРегИнField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public СвЮЛЕГРЮЛТип1 НаимИННЮЛ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвУпрОргПредИнЮЛ1 ПредИнЮЛ {
            get {
                return this.ПредИнЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.ПредИнЮЛField, value) != true)) {
                    this.ПредИнЮЛField = value;
                    this.RaisePropertyChanged("ПредИнЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public АдрРФЕГРЮЛТип1 СвАдрРФ {
            get {
                return this.СвАдрРФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвАдрРФField, value) != true)) {
                    this.СвАдрРФField = value;
                    this.RaisePropertyChanged("СвАдрРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг[] СвНедДанУпрОрг {
            get {
                return this.СвНедДанУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУпрОргField, value) != true)) {
                    this.СвНедДанУпрОргField = value;
                    this.RaisePropertyChanged("СвНедДанУпрОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public СвНомТелТип1 СвНомТел {
            get {
                return this.СвНомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНомТелField, value) != true)) {
                    this.СвНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСвУпрОргСвПредЮЛ1 СвПредЮЛ {
            get {
                return this.СвПредЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПредЮЛField, value) != true)) {
                    this.СвПредЮЛField = value;
                    this.RaisePropertyChanged("СвПредЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public СвРегИнЮЛЕГРЮЛТип1 СвРегИн {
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСведДолжнФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ФайлДокументСвЮЛСведДолжнФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрИнЕГРЮЛТип1 АдрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 АдресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвДискв1[] СвДисквField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвДолжн1 СвДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ[] СвНедДанДолжнФЛField;
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип1 СвНомТелField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 СвФЛField;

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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public АдрИнЕГРЮЛТип1 АдрМЖИн {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public АдрРФЕГРЮЛТип1 АдресМЖРФ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСведДолжнФЛСвДискв1[] СвДискв {
            get {
                return this.СвДисквField;
            }
            set {
                if ((object.ReferenceEquals(this.СвДисквField, value) != true)) {
                    this.СвДисквField = value;
                    this.RaisePropertyChanged("СвДискв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСведДолжнФЛСвДолжн1 СвДолжн {
            get {
                return this.СвДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.СвДолжнField, value) != true)) {
                    this.СвДолжнField = value;
                    this.RaisePropertyChanged("СвДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ[] СвНедДанДолжнФЛ {
            get {
                return this.СвНедДанДолжнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанДолжнФЛField, value) != true)) {
                    this.СвНедДанДолжнФЛField = value;
                    this.RaisePropertyChanged("СвНедДанДолжнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public СвНомТелТип1 СвНомТел {
            get {
                return this.СвНомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНомТелField, value) != true)) {
                    this.СвНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ГРНДатаТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ГРНДатаТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаЗаписиField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public string ГРН {
            get {
                return this.ГРНField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНField, value) != true)) {
                    this.ГРНField = value;
                    this.RaisePropertyChanged("ГРН");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public System.Nullable<System.DateTime> ДатаЗаписи {
            get {
                return this.ДатаЗаписиField;
            }
            set {
                if ((this.ДатаЗаписиField.Equals(value) != true)) {
                    this.ДатаЗаписиField = value;
                    this.RaisePropertyChanged("ДатаЗаписи");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="АдрРФЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class АдрРФЕГРЮЛТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГородТип1 ГородField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ДомField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИндексField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КвартField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодАдрКладрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодРегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КорпусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private НаселПунктТип1 НаселПунктField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РайонТип1 РайонField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РегионТип1 РегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УлицаТип1 УлицаField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public ГородТип1 Город {
            get {
                return this.ГородField;
            }
            set {
                if ((object.ReferenceEquals(this.ГородField, value) != true)) {
                    this.ГородField = value;
                    this.RaisePropertyChanged("Город");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public string Дом {
            get {
                return this.ДомField;
            }
            set {
                if ((object.ReferenceEquals(this.ДомField, value) != true)) {
                    this.ДомField = value;
                    this.RaisePropertyChanged("Дом");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public string Индекс {
            get {
                return this.ИндексField;
            }
            set {
                if ((object.ReferenceEquals(this.ИндексField, value) != true)) {
                    this.ИндексField = value;
                    this.RaisePropertyChanged("Индекс");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public string Кварт {
            get {
                return this.КвартField;
            }
            set {
                if ((object.ReferenceEquals(this.КвартField, value) != true)) {
                    this.КвартField = value;
                    this.RaisePropertyChanged("Кварт");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public string КодАдрКладр {
            get {
                return this.КодАдрКладрField;
            }
            set {
                if ((object.ReferenceEquals(this.КодАдрКладрField, value) != true)) {
                    this.КодАдрКладрField = value;
                    this.RaisePropertyChanged("КодАдрКладр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public string Корпус {
            get {
                return this.КорпусField;
            }
            set {
                if ((object.ReferenceEquals(this.КорпусField, value) != true)) {
                    this.КорпусField = value;
                    this.RaisePropertyChanged("Корпус");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public НаселПунктТип1 НаселПункт {
            get {
                return this.НаселПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.НаселПунктField, value) != true)) {
                    this.НаселПунктField = value;
                    this.RaisePropertyChanged("НаселПункт");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public РайонТип1 Район {
            get {
                return this.РайонField;
            }
            set {
                if ((object.ReferenceEquals(this.РайонField, value) != true)) {
                    this.РайонField = value;
                    this.RaisePropertyChanged("Район");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public РегионТип1 Регион {
            get {
                return this.РегионField;
            }
            set {
                if ((object.ReferenceEquals(this.РегионField, value) != true)) {
                    this.РегионField = value;
                    this.RaisePropertyChanged("Регион");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=false)]
        public УлицаТип1 Улица {
            get {
                return this.УлицаField;
            }
            set {
                if ((object.ReferenceEquals(this.УлицаField, value) != true)) {
                    this.УлицаField = value;
                    this.RaisePropertyChanged("Улица");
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
