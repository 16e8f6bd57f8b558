namespace OBVEVO.CaseBook.CaseBook {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН", Namespace="")]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИмяField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОтчествоField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ФамилияField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаИсправField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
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
        public string ИННФЛ {
            get {
                return this.ИННФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.ИННФЛField, value) != true)) {
                    this.ИННФЛField = value;
                    this.RaisePropertyChanged("ИННФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Имя {
            get {
                return this.ИмяField;
            }
            set {
                if ((object.ReferenceEquals(this.ИмяField, value) != true)) {
                    this.ИмяField = value;
                    this.RaisePropertyChanged("Имя");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Отчество {
            get {
                return this.ОтчествоField;
            }
            set {
                if ((object.ReferenceEquals(this.ОтчествоField, value) != true)) {
                    this.ОтчествоField = value;
                    this.RaisePropertyChanged("Отчество");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Фамилия {
            get {
                return this.ФамилияField;
            }
            set {
                if ((object.ReferenceEquals(this.ФамилияField, value) != true)) {
                    this.ФамилияField = value;
                    this.RaisePropertyChanged("Фамилия");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНДатаТип ГРНДатаИспр {
            get {
                return this.ГРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИсправField, value) != true)) {
                    this.ГРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, combined, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, removed, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛ", Namespace="")]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН СвФИОИНННField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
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
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН СвФИОИНН {
            get {
                return this.СвФИОИНННField;
            }
            set {
                if ((object.ReferenceEquals(this.СвФИОИНННField, value) != true)) {
                    this.СвФИОИНННField = value;
                    this.RaisePropertyChanged("СвФИОИНН");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, combined, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, removed, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвУпрОрг", Namespace="")]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвУпрОрг : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛПолнField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, combined, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, removed, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвЮЛ", Namespace="")]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимЮЛПолнField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, combined, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, removed, propertyChanged2);
                } while ((propertyChanged != propertyChanged2));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
