namespace OBVEVO.CaseBook.CaseBook {
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимПИФField;
        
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
                return this.гРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсправField, value) != true)) {
                    this.гРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимПИФ {
            get {
                return this.наимПИФField;
            }
            set {
                if ((object.ReferenceEquals(this.наимПИФField, value) != true)) {
                    this.наимПИФField = value;
                    this.RaisePropertyChanged("НаимПИФ");
                }
            }
        }
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 упрКомпПифField;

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
        public СвЮЛЕГРЮЛТип1 УпрКомпПиф {
            get {
                return this.упрКомпПифField;
            }
            set {
                if ((object.ReferenceEquals(this.упрКомпПифField, value) != true)) {
                    this.упрКомпПифField = value;
                    this.RaisePropertyChanged("УпрКомпПиф");
                }
            }
        }

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНедДанУчрТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвНедДанУчрТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТипПризнНедДанУчр признНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 решСудНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string текстНедДанУчрField;
        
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
                return this.гРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсправField, value) != true)) {
                    this.гРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТипПризнНедДанУчр ПризнНедДанУчр {
            get {
                return this.признНедДанУчрField;
            }
            set {
                if ((this.признНедДанУчрField.Equals(value) != true)) {
                    this.признНедДанУчрField = value;
                    this.RaisePropertyChanged("ПризнНедДанУчр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСудНедДанУчр {
            get {
                return this.решСудНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.решСудНедДанУчрField, value) != true)) {
                    this.решСудНедДанУчрField = value;
                    this.RaisePropertyChanged("РешСудНедДанУчр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстНедДанУчр {
            get {
                return this.текстНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.текстНедДанУчрField, value) != true)) {
                    this.текстНедДанУчрField = value;
                    this.RaisePropertyChanged("ТекстНедДанУчр");
                }
            }
        }
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОбремТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвОбремТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТипВидОбрем1 видОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 решСудField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТипСвЗалогДержФЛ1 свЗалогДержФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТипСвЗалогДержЮЛ1 свЗалогДержЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string срокОбремененияField;
        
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
        public СвОбремТипВидОбрем1 ВидОбрем {
            get {
                return this.видОбремField;
            }
            set {
                if ((this.видОбремField.Equals(value) != true)) {
                    this.видОбремField = value;
                    this.RaisePropertyChanged("ВидОбрем");
                }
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
                return this.гРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсправField, value) != true)) {
                    this.гРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСуд {
            get {
                return this.решСудField;
            }
            set {
                if ((object.ReferenceEquals(this.решСудField, value) != true)) {
                    this.решСудField = value;
                    this.RaisePropertyChanged("РешСуд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТипСвЗалогДержФЛ1 СвЗалогДержФЛ {
            get {
                return this.свЗалогДержФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свЗалогДержФЛField, value) != true)) {
                    this.свЗалогДержФЛField = value;
                    this.RaisePropertyChanged("СвЗалогДержФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТипСвЗалогДержЮЛ1 СвЗалогДержЮЛ {
            get {
                return this.свЗалогДержЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свЗалогДержЮЛField, value) != true)) {
                    this.свЗалогДержЮЛField = value;
                    this.RaisePropertyChanged("СвЗалогДержЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СрокОбременения {
            get {
                return this.срокОбремененияField;
            }
            set {
                if ((object.ReferenceEquals(this.срокОбремененияField, value) != true)) {
                    this.срокОбремененияField = value;
                    this.RaisePropertyChanged("СрокОбременения");
                }
            }
        }
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОбремТипСвЗалогДержФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвОбремТипСвЗалогДержФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрИнЕГРЮЛТип1 адрМЖИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 адресМЖРФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНотУдДогЗалТип1 свНотУдДогЗалField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип свРождФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 свФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип удЛичнФЛField;
        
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
        public СвНотУдДогЗалТип1 СвНотУдДогЗал {
            get {
                return this.свНотУдДогЗалField;
            }
            set {
                if ((object.ReferenceEquals(this.свНотУдДогЗалField, value) != true)) {
                    this.свНотУдДогЗалField = value;
                    this.RaisePropertyChanged("СвНотУдДогЗал");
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

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвОбремТипСвЗалогДержЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвОбремТипСвЗалогДержЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 наимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНотУдДогЗалТип1 свНотУдДогЗалField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип1 свРегИнField;
        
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
        public СвНотУдДогЗалТип1 СвНотУдДогЗал {
            get {
                return this.свНотУдДогЗалField;
            }
            set {
                if ((object.ReferenceEquals(this.свНотУдДогЗалField, value) != true)) {
                    this.свНотУдДогЗалField = value;
                    this.RaisePropertyChanged("СвНотУдДогЗал");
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
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНотУдДогЗалТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвНотУдДогЗалТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string номерField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 свНотариусField;
        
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
        public System.Nullable<System.DateTime> Дата {
            get {
                return this.датаField;
            }
            set {
                if ((this.датаField.Equals(value) != true)) {
                    this.датаField = value;
                    this.RaisePropertyChanged("Дата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Номер {
            get {
                return this.номерField;
            }
            set {
                if ((object.ReferenceEquals(this.номерField, value) != true)) {
                    this.номерField = value;
                    this.RaisePropertyChanged("Номер");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвФЛЕГРЮЛТип1 СвНотариус {
            get {
                return this.свНотариусField;
            }
            set {
                if ((object.ReferenceEquals(this.свНотариусField, value) != true)) {
                    this.свНотариусField = value;
                    this.RaisePropertyChanged("СвНотариус");
                }
            }
        }
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler _a;
                do {
                    _a = handler;
                    System.ComponentModel.PropertyChangedEventHandler _b = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(_a, value)));
                    handler = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, _b, _a);
                }
                while ((handler != _a));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
