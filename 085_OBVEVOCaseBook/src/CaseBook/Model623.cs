namespace OBVEVO.CaseBook.CaseBook {

    [System.Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 ДоляУстКапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ1 СвНаимПИФField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] СвНедДанУчрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] СвОбремField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ1 СвУпрКомпПИФField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.ДоляУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляУстКапField, value) != true)) {
                    this.ДоляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ1 СвНаимПИФ {
            get {
                return this.СвНаимПИФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНаимПИФField, value) != true)) {
                    this.СвНаимПИФField = value;
                    this.RaisePropertyChanged("СвНаимПИФ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.СвНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУчрField, value) != true)) {
                    this.СвНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.СвОбремField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбремField, value) != true)) {
                    this.СвОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ1 СвУпрКомпПИФ {
            get {
                return this.СвУпрКомпПИФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУпрКомпПИФField, value) != true)) {
                    this.СвУпрКомпПИФField = value;
                    this.RaisePropertyChanged("СвУпрКомпПИФ");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрРФСубМО", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрРФСубМО1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр1 ВидНаимУчрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 ДоляУстКапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] СвНедДанУчрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] СвОбремField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр1[] СвОргОсущПрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр1[] СвФЛОсущПрField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр1 ВидНаимУчр {
            get {
                return this.ВидНаимУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидНаимУчрField, value) != true)) {
                    this.ВидНаимУчрField = value;
                    this.RaisePropertyChanged("ВидНаимУчр");
                }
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
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.ДоляУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляУстКапField, value) != true)) {
                    this.ДоляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.СвНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУчрField, value) != true)) {
                    this.СвНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.СвОбремField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбремField, value) != true)) {
                    this.СвОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр1[] СвОргОсущПр {
            get {
                return this.СвОргОсущПрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОргОсущПрField, value) != true)) {
                    this.СвОргОсущПрField = value;
                    this.RaisePropertyChanged("СвОргОсущПр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр1[] СвФЛОсущПр {
            get {
                return this.СвФЛОсущПрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвФЛОсущПрField, value) != true)) {
                    this.СвФЛОсущПрField = value;
                    this.RaisePropertyChanged("СвФЛОсущПр");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрИнЕГРЮЛТип1 АдрМЖИнField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип1 АдресМЖРФField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 ДоляУстКапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл1 ЛицоУпрНаслField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ1 СвДовУпрФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ1 СвДовУпрЮЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] СвНедДанУчрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] СвОбремField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТип СвРождФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип1 СвФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
                return this.АдрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true)) {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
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
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.ДоляУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляУстКапField, value) != true)) {
                    this.ДоляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл1 ЛицоУпрНасл {
            get {
                return this.ЛицоУпрНаслField;
            }
            set {
                if ((object.ReferenceEquals(this.ЛицоУпрНаслField, value) != true)) {
                    this.ЛицоУпрНаслField = value;
                    this.RaisePropertyChanged("ЛицоУпрНасл");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ1 СвДовУпрФЛ {
            get {
                return this.СвДовУпрФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвДовУпрФЛField, value) != true)) {
                    this.СвДовУпрФЛField = value;
                    this.RaisePropertyChanged("СвДовУпрФЛ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ1 СвДовУпрЮЛ {
            get {
                return this.СвДовУпрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвДовУпрЮЛField, value) != true)) {
                    this.СвДовУпрЮЛField = value;
                    this.RaisePropertyChanged("СвДовУпрЮЛ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.СвНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУчрField, value) != true)) {
                    this.СвНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.СвОбремField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбремField, value) != true)) {
                    this.СвОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }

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

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛИн", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛИн1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 ДоляУстКапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 НаимИННЮЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] СвНедДанУчрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] СвОбремField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип1 СвРегИнField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.ДоляУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляУстКапField, value) != true)) {
                    this.ДоляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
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

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.СвНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУчрField, value) != true)) {
                    this.СвНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.СвОбремField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбремField, value) != true)) {
                    this.СвОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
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

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛРос", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛРос1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 ДоляУстКапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип1 НаимИННЮЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] СвНедДанУчрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] СвОбремField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1 СвРегСтарыеField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.ДоляУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляУстКапField, value) != true)) {
                    this.ДоляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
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

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.СвНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУчрField, value) != true)) {
                    this.СвНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.СвОбремField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбремField, value) != true)) {
                    this.СвОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1 СвРегСтарые {
            get {
                return this.СвРегСтарыеField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегСтарыеField, value) != true)) {
                    this.СвРегСтарыеField = value;
                    this.RaisePropertyChanged("СвРегСтарые");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged1 = this.propertyChanged;
                do {
                    propertyChanged2 = propertyChanged1;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged1 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged2);
                } while ((object.ReferenceEquals(propertyChanged1, propertyChanged2) != true));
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
