#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Xml.Serialization;

    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвПреем", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class ФайлДокументСвЮЛСвПреем1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсprField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string иННField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимЮЛПолнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string оГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг1 свЮЛсложнРеоргField;
        
        [global::System.ComponentModel.Browsable(false)]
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
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИсprField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсprField, value) != true)) {
                    this.гРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИНН {
            get {
                return this.иННField;
            }
            set {
                if ((object.ReferenceEquals(this.иННField, value) != true)) {
                    this.иННField = value;
                    this.RaisePropertyChanged("ИНН");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимЮЛПолн {
            get {
                return this.наимЮЛПолнField;
            }
            set {
                if ((object.ReferenceEquals(this.наимЮЛПолнField, value) != true)) {
                    this.наимЮЛПолнField = value;
                    this.RaisePropertyChanged("НаимЮЛПолн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОГРН {
            get {
                return this.оГРНField;
            }
            set {
                if ((object.ReferenceEquals(this.оГРНField, value) != true)) {
                    this.оГРНField = value;
                    this.RaisePropertyChanged("ОГРН");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг1 СвЮЛсложнРеорг {
            get {
                return this.свЮЛсложнРеоргField;
            }
            set {
                if ((object.ReferenceEquals(this.свЮЛсложнРеоргField, value) != true)) {
                    this.свЮЛсложнРеоргField = value;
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
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРеорг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class ФайлДокументСвЮЛСвРеорг1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1[] гРНДатаИзмСостРеоргЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ1[] свРеоргЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвСтатус1 свСтатусField;
        
        [global::System.ComponentModel.Browsable(false)]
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
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1[] ГРНДатаИзмСостРеоргЮЛ {
            get {
                return this.гРНДатаИзмСостРеоргЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИзмСостРеоргЮЛField, value) != true)) {
                    this.гРНДатаИзмСостРеоргЮЛField = value;
                    this.RaisePropertyChanged("ГРНДатаИзмСостРеоргЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ1[] СвРеоргЮЛ {
            get {
                return this.свРеоргЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свРеоргЮЛField, value) != true)) {
                    this.свРеоргЮЛField = value;
                    this.RaisePropertyChanged("СвРеоргЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРеоргСвСтатус1 СвСтатус {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвСтатус", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class ФайлДокументСвЮЛСвСтатус1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсprField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ1 свРешИсклЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвСтатусСвСтатус1 свСтатусField;
        
        [global::System.ComponentModel.Browsable(false)]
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
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИсprField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсprField, value) != true)) {
                    this.гРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ1 СвРешИсклЮЛ {
            get {
                return this.свРешИсклЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свРешИсклЮЛField, value) != true)) {
                    this.свРешИсклЮЛField = value;
                    this.RaisePropertyChanged("СвРешИсклЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвСтатусСвСтатус1 СвСтатус {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class ФайлДокументСвЮЛСвУпрОрг1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 наимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргПредИнЮЛ1 предИнЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 свАдрРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг[] свНедДанУпрОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип1 свНомТелField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргСвПредЮЛ1 свПредЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип1 свРегИнField;
        
        [global::System.ComponentModel.Browsable(false)]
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
                return this.гРНДатаПервField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаПервField, value) != true)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвЮЛЕГРЮЛТип1 НаимИННЮЛ {
            get {
                return this.наимИННЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.наимИННЮЛField, value) != true)) {
                    this.наимИННЮЛField = value;
                    this.RaisePropertyChanged("НаимИННЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУпрОргПредИнЮЛ1 ПредИнЮЛ {
            get {
                return this.предИнЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.предИнЮЛField, value) != true)) {
                    this.предИнЮЛField = value;
                    this.RaisePropertyChanged("ПредИнЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public АдрРФЕГРЮЛТип1 СвАдрРФ {
            get {
                return this.свАдрРФField;
            }
            set {
                if ((object.ReferenceEquals(this.свАдрРФField, value) != true)) {
                    this.свАдрРФField = value;
                    this.RaisePropertyChanged("СвАдрРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг[] СвНедДанУпрОрг {
            get {
                return this.свНедДанУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.свНедДанУпрОргField, value) != true)) {
                    this.свНедДанУпрОргField = value;
                    this.RaisePropertyChanged("СвНедДанУпрОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНомТелТип1 СвНомТел {
            get {
                return this.свНомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.свНомТелField, value) != true)) {
                    this.свНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУпрОргСвПредЮЛ1 СвПредЮЛ {
            get {
                return this.свПредЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свПредЮЛField, value) != true)) {
                    this.свПредЮЛField = value;
                    this.RaisePropertyChanged("СвПредЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРегИнЮЛЕГРЮЛТип1 СвРегИн {
            get {
                return this.свРегИнField;
            }
            set {
                if ((object.ReferenceEquals(this.свРегИнField, value) != true)) {
                    this.свРегИнField = value;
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
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСведДолжнФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class ФайлДокументСвЮЛСведДолжнФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрИнЕГРЮЛТип1 адрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 адресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвДискв1[] свДисквField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвДолжн1 свДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ[] свНедДанДолжнФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип1 свНомТелField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип свРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 свФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип удЛичнФЛField;
        
        [global::System.ComponentModel.Browsable(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.адрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.адрМЖИнField, value) != true)) {
                    this.адрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.адресМЖРФField;
            }
            set {
                if ((object.ReferenceEquals(this.адресМЖРФField, value) != true)) {
                    this.адресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаПерв {
            get {
                return this.гРНДатаПервField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаПервField, value) != true)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСведДолжнФЛСвДискв1[] СвДискв {
            get {
                return this.свДисквField;
            }
            set {
                if ((object.ReferenceEquals(this.свДисквField, value) != true)) {
                    this.свДисквField = value;
                    this.RaisePropertyChanged("СвДискв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСведДолжнФЛСвДолжн1 СвДолжн {
            get {
                return this.свДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.свДолжнField, value) != true)) {
                    this.свДолжнField = value;
                    this.RaisePropertyChanged("СвДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ[] СвНедДанДолжнФЛ {
            get {
                return this.свНедДанДолжнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свНедДанДолжнФЛField, value) != true)) {
                    this.свНедДанДолжнФЛField = value;
                    this.RaisePropertyChanged("СвНедДанДолжнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНомТелТип1 СвНомТел {
            get {
                return this.свНомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.свНомТелField, value) != true)) {
                    this.свНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.свРождФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свРождФЛField, value) != true)) {
                    this.свРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвФЛЕГРЮЛТип1 СвФЛ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.удЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.удЛичнФЛField, value) != true)) {
                    this.удЛичнФЛField = value;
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
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ГРНДатаТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class ГРНДатаТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string гРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаЗаписиField;
        
        [global::System.ComponentModel.Browsable(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ГРН {
            get {
                return this.гРНField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНField, value) != true)) {
                    this.гРНField = value;
                    this.RaisePropertyChanged("ГРН");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаЗаписи {
            get {
                return this.датаЗаписиField;
            }
            set {
                if ((this.датаЗаписиField.Equals(value) != true)) {
                    this.датаЗаписиField = value;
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
}

#pragma warning restore 1591
