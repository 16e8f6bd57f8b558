namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргСвПредЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУпрОргСвПредЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerialized]
        private System.Runtime.Serialization.ExtensionDataObject _extensionData;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string наимПредЮЛField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this._extensionData;
            }
            set {
                this._extensionData = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимПредЮЛ {
            get {
                return this.наимПредЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.наимПредЮЛField, value) != true)) {
                    this.наимПредЮЛField = value;
                    this.RaisePropertyChanged("НаимПредЮЛ");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвРегИнЮЛЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвРегИнЮЛЕГРЮЛТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerialized]
        private System.Runtime.Serialization.ExtensionDataObject _extensionData;

        [global::System.Runtime.Serialization.OptionalField()]
        private string адрСтрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> датаРегField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string наимРегОргField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string наимСтранField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string оКСМField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string регНомерField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this._extensionData;
            }
            set {
                this._extensionData = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string АдрСтр {
            get {
                return this.адрСтрField;
            }
            set {
                if ((object.ReferenceEquals(this.адрСтрField, value) != true)) {
                    this.адрСтрField = value;
                    this.RaisePropertyChanged("АдрСтр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРег {
            get {
                return this.датаРегField;
            }
            set {
                if ((this.датаРегField.Equals(value) != true)) {
                    this.датаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРегОрг {
            get {
                return this.наимРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.наимРегОргField, value) != true)) {
                    this.наимРегОргField = value;
                    this.RaisePropertyChanged("НаимРегОрг");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтран {
            get {
                return this.наимСтранField;
            }
            set {
                if ((object.ReferenceEquals(this.наимСтранField, value) != true)) {
                    this.наимСтранField = value;
                    this.RaisePropertyChanged("НаимСтран");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ОКСМ {
            get {
                return this.оКСМField;
            }
            set {
                if ((object.ReferenceEquals(this.оКСМField, value) != true)) {
                    this.оКСМField = value;
                    this.RaisePropertyChanged("ОКСМ");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомер {
            get {
                return this.регНомерField;
            }
            set {
                if ((object.ReferenceEquals(this.регНомерField, value) != true)) {
                    this.регНомерField = value;
                    this.RaisePropertyChanged("РегНомер");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerialized]
        private System.Runtime.Serialization.ExtensionDataObject _extensionData;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОргПризнНедДанУпрОрг признНедДанУпрОргField;

        [global::System.Runtime.Serialization.OptionalField()]
        private РешСудТип1 решСудНедДанУпрОргField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string текстНедДанУпрОргField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this._extensionData;
            }
            set {
                this._extensionData = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОргПризнНедДанУпрОрг ПризнНедДанУпрОрг {
            get {
                return this.признНедДанУпрОргField;
            }
            set {
                if ((this.признНедДанУпрОргField.Equals(value) != true)) {
                    this.признНедДанУпрОргField = value;
                    this.RaisePropertyChanged("ПризнНедДанУпрОрг");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСудНедДанУпрОрг {
            get {
                return this.решСудНедДанУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.решСудНедДанУпрОргField, value) != true)) {
                    this.решСудНедДанУпрОргField = value;
                    this.RaisePropertyChanged("РешСудНедДанУпрОрг");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстНедДанУпрОрг {
            get {
                return this.текстНедДанУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.текстНедДанУпрОргField, value) != true)) {
                    this.текстНедДанУпрОргField = value;
                    this.RaisePropertyChanged("ТекстНедДанУпрОрг");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвРождЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвРождЕГРЮЛТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerialized]
        private System.Runtime.Serialization.ExtensionDataObject _extensionData;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> датаРождField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string местоРождField;

        [global::System.Runtime.Serialization.OptionalField()]
        private СвРождЕГРЮЛТипПрДатаРожд прДатаРождField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this._extensionData;
            }
            set {
                this._extensionData = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРожд {
            get {
                return this.датаРождField;
            }
            set {
                if ((this.датаРождField.Equals(value) != true)) {
                    this.датаРождField = value;
                    this.RaisePropertyChanged("ДатаРожд");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string МестоРожд {
            get {
                return this.местоРождField;
            }
            set {
                if ((object.ReferenceEquals(this.местоРождField, value) != true)) {
                    this.местоРождField = value;
                    this.RaisePropertyChanged("МестоРожд");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТипПрДатаРожд ПрДатаРожд {
            get {
                return this.прДатаРождField;
            }
            set {
                if ((this.прДатаРождField.Equals(value) != true)) {
                    this.прДатаРождField = value;
                    this.RaisePropertyChanged("ПрДатаРожд");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="УдЛичнЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class УдЛичнЕГРЮЛТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerialized]
        private System.Runtime.Serialization.ExtensionDataObject _extensionData;

        [global::System.Runtime.Serialization.OptionalField()]
        private string выдДокField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> датаДокField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string кодВидДокField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string кодВыдДокField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string наимДокField;

        [global::System.Runtime.Serialization.OptionalField()]
        private string серНомДокField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this._extensionData;
            }
            set {
                this._extensionData = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ВыдДок {
            get {
                return this.выдДокField;
            }
            set {
                if ((object.ReferenceEquals(this.выдДокField, value) != true)) {
                    this.выдДокField = value;
                    this.RaisePropertyChanged("ВыдДок");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаДок {
            get {
                return this.датаДокField;
            }
            set {
                if ((this.датаДокField.Equals(value) != true)) {
                    this.датаДокField = value;
                    this.RaisePropertyChanged("ДатаДок");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string КодВидДок {
            get {
                return this.кодВидДокField;
            }
            set {
                if ((object.ReferenceEquals(this.кодВидДокField, value) != true)) {
                    this.кодВидДокField = value;
                    this.RaisePropertyChanged("КодВидДок");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string КодВыдДок {
            get {
                return this.кодВыдДокField;
            }
            set {
                if ((object.ReferenceEquals(this.кодВыдДокField, value) != true)) {
                    this.кодВыдДокField = value;
                    this.RaisePropertyChanged("КодВыдДок");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимДок {
            get {
                return this.наимДокField;
            }
            set {
                if ((object.ReferenceEquals(this.наимДокField, value) != true)) {
                    this.наимДокField = value;
                    this.RaisePropertyChanged("НаимДок");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string СерНомДок {
            get {
                return this.серНомДокField;
            }
            set {
                if ((object.ReferenceEquals(this.серНомДокField, value) != true)) {
                    this.серНомДокField = value;
                    this.RaisePropertyChanged("СерНомДок");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУстКапСведУмУК", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУстКапСведУмУК1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerialized]
        private System.Runtime.Serialization.ExtensionDataObject _extensionData;

        [global::System.Runtime.Serialization.OptionalField()]
        private decimal велУмУКField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> датаРешField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this._extensionData;
            }
            set {
                this._extensionData = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public decimal ВелУмУК {
            get {
                return this.велУмУКField;
            }
            set {
                if ((this.велУмУКField.Equals(value) != true)) {
                    this.велУмУКField = value;
                    this.RaisePropertyChanged("ВелУмУК");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРеш {
            get {
                return this.датаРешField;
            }
            set {
                if ((this.датаРешField.Equals(value) != true)) {
                    this.датаРешField = value;
                    this.RaisePropertyChanged("ДатаРеш");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged1;
                    global::System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedField, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
