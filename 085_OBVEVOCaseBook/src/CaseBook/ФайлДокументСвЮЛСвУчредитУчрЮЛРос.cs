namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛРос", Namespace="")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛРос : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип НаимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые СвРегСтарыеField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип ДоляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип[] СвОбремField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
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
        public СвЮЛЕГРЮЛТип НаимИННЮЛ {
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
        public ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые СвРегСтарые {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ДоляУстКапЕГРЮЛТип ДоляУстКап {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public СвОбремТип[] СвОбрем {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛИн", Namespace="")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛИн : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип НаимИННЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип СвРегИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип ДоляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип[] СвОбремField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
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
        public СвЮЛЕГРЮЛТип НаимИННЮЛ {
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
        public СвРегИнЮЛЕГРЮЛТип СвРегИн {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ДоляУстКапЕГРЮЛТип ДоляУстКап {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public СвОбремТип[] СвОбрем {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрФЛ", Namespace="")]
    public class ФайлДокументСвЮЛСвУчредитУчрФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип ДоляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип[] СвОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ СвДовУпрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ СвДовУпрФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл ЛицоУпрНаслField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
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
        public СвФЛЕГРЮЛТип СвФЛ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public ДоляУстКапЕГРЮЛТип ДоляУстКап {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public СвОбремТип[] СвОбрем {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ СвДовУпрЮЛ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ СвДовУпрФЛ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл ЛицоУпрНасл {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрРФСубМО", Namespace="")]
    public class ФайлДокументСвЮЛСвУчредитУчрРФСубМО : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр ВидНаимУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип ДоляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр[] СвОргОсущПрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр[] СвФЛОсущПрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип[] СвОбремField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр ВидНаимУчр {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public ДоляУстКапЕГРЮЛТип ДоляУстКап {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр[] СвОргОсущПр {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр[] СвФЛОсущПр {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public СвОбремТип[] СвОбрем {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФ", Namespace="")]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ СвНаимПИФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ СвУпрКомпПИФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип ДоляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип[] СвОбремField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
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
        public ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ СвНаимПИФ {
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
        public ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ СвУпрКомпПИФ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ДоляУстКапЕГРЮЛТип ДоляУстКап {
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public СвОбремТип[] СвОбрем {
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
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые", Namespace="")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаИсprField;
        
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
        public System.DateTime ДатаРег {
            get {
                return this.ДатаРегField;
            }
            set {
                if ((this.ДатаРегField.Equals(value) != true)) {
                    this.ДатаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРО {
            get {
                return this.НаимРОField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимРОField, value) != true)) {
                    this.НаимРОField = value;
                    this.RaisePropertyChanged("НаимРО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНом {
            get {
                return this.РегНомField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомField, value) != true)) {
                    this.РегНомField = value;
                    this.RaisePropertyChanged("РегНом");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНДатаТип ГРНДатаИспр {
            get {
                return this.ГРНДатаИсprField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсprField, value) != true)) {
                    this.ГРНДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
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
