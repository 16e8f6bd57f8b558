namespace OBVEVO.CaseBook.CaseBook {

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвИПСвФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвФЛПол ПолField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФИО1Тип ФИОЛатField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФИО1Тип ФИОРусField;
        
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

        public ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФайлДокументСвИПСвФЛПол Пол {
            get {
                return this.ПолField;
            }
            set {
                if ((this.ПолField.Equals(value) != true)) {
                    this.ПолField = value;
                    this.RaisePropertyChanged("Пол");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФИО1Тип ФИОЛат {
            get {
                return this.ФИОЛатField;
            }
            set {
                if ((object.ReferenceEquals(this.ФИОЛатField, value) != true)) {
                    this.ФИОЛатField = value;
                    this.RaisePropertyChanged("ФИОЛат");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФИО1Тип ФИОРус {
            get {
                return this.ФИОРусField;
            }
            set {
                if ((object.ReferenceEquals(this.ФИОРусField, value) != true)) {
                    this.ФИОРусField = value;
                    this.RaisePropertyChanged("ФИОРус");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object)(propertyChanged) != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИП", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвИПСвЗапЕГРИП : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ВидЗапТип2 ВидЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ИдГРНИПДатаТип ГРНИПДатаИспрПредField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ИдГРНИПДатаТип ГРНИПДатаНедПредField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИдЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегОргТип2 СвРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСвид[] СвСвидField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап СвСтатусЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСведПредДок[] СведПредДокField;
        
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

        public ВидЗапТип2 ВидЗап {
            get {
                return this.ВидЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидЗапField, value) != true)) {
                    this.ВидЗапField = value;
                    this.RaisePropertyChanged("ВидЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string ГРНИП {
            get {
                return this.ГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПField, value) != true)) {
                    this.ГРНИПField = value;
                    this.RaisePropertyChanged("ГРНИП");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ИдГРНИПДатаТип ГРНИПДатаИспрПред {
            get {
                return this.ГРНИПДатаИспрПредField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрПредField, value) != true)) {
                    this.ГРНИПДатаИспрПредField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспрПред");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ИдГРНИПДатаТип ГРНИПДатаНедПред {
            get {
                return this.ГРНИПДатаНедПредField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаНедПредField, value) != true)) {
                    this.ГРНИПДатаНедПредField = value;
                    this.RaisePropertyChanged("ГРНИПДатаНедПред");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public System.Nullable<System.DateTime> ДатаЗап {
            get {
                return this.ДатаЗапField;
            }
            set {
                if ((this.ДатаЗапField.Equals(value) != true)) {
                    this.ДатаЗапField = value;
                    this.RaisePropertyChanged("ДатаЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string ИдЗап {
            get {
                return this.ИдЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ИдЗапField, value) != true)) {
                    this.ИдЗапField = value;
                    this.RaisePropertyChanged("ИдЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public СвРегОргТип2 СвРегОрг {
            get {
                return this.СвРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегОргField, value) != true)) {
                    this.СвРегОргField = value;
                    this.RaisePropertyChanged("СвРегОрг");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФайлДокументСвИПСвЗапЕГРИПСвСвид[] СвСвид {
            get {
                return this.СвСвидField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСвидField, value) != true)) {
                    this.СвСвидField = value;
                    this.RaisePropertyChanged("СвСвид");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап СвСтатусЗап {
            get {
                return this.СвСтатусЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСтатусЗапField, value) != true)) {
                    this.СвСтатусЗапField = value;
                    this.RaisePropertyChanged("СвСтатусЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФайлДокументСвИПСвЗапЕГРИПСведПредДок[] СведПредДок {
            get {
                return this.СведПредДокField;
            }
            set {
                if ((object.ReferenceEquals(this.СведПредДокField, value) != true)) {
                    this.СведПредДокField = value;
                    this.RaisePropertyChanged("СведПредДок");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object)(propertyChanged) != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЛицензия", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвИПСвЛицензия : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип ГРНИПДатаField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип ГРНИПДатаИспрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаНачЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОкончЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ЛицОргВыдЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] МестоДейстЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] НаимЛицВидДеятField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЛицензияСвПриостЛиц СвПриостЛицField;
        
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

        public ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public System.Nullable<System.DateTime> ДатаЛиц {
            get {
                return this.ДатаЛицField;
            }
            set {
                if ((this.ДатаЛицField.Equals(value) != true)) {
                    this.ДатаЛицField = value;
                    this.RaisePropertyChanged("ДатаЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public System.Nullable<System.DateTime> ДатаНачЛиц {
            get {
                return this.ДатаНачЛицField;
            }
            set {
                if ((this.ДатаНачЛицField.Equals(value) != true)) {
                    this.ДатаНачЛицField = value;
                    this.RaisePropertyChanged("ДатаНачЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public System.Nullable<System.DateTime> ДатаОкончЛиц {
            get {
                return this.ДатаОкончЛицField;
            }
            set {
                if ((this.ДатаОкончЛицField.Equals(value) != true)) {
                    this.ДатаОкончЛицField = value;
                    this.RaisePropertyChanged("ДатаОкончЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string ЛицОргВыдЛиц {
            get {
                return this.ЛицОргВыдЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.ЛицОргВыдЛицField, value) != true)) {
                    this.ЛицОргВыдЛицField = value;
                    this.RaisePropertyChanged("ЛицОргВыдЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string[] МестоДейстЛиц {
            get {
                return this.МестоДейстЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.МестоДейстЛицField, value) != true)) {
                    this.МестоДейстЛицField = value;
                    this.RaisePropertyChanged("МестоДейстЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string[] НаимЛицВидДеят {
            get {
                return this.НаимЛицВидДеятField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимЛицВидДеятField, value) != true)) {
                    this.НаимЛицВидДеятField = value;
                    this.RaisePropertyChanged("НаимЛицВидДеят");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string НомЛиц {
            get {
                return this.НомЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.НомЛицField, value) != true)) {
                    this.НомЛицField = value;
                    this.RaisePropertyChanged("НомЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public ФайлДокументСвИПСвЛицензияСвПриостЛиц СвПриостЛиц {
            get {
                return this.СвПриостЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПриостЛицField, value) != true)) {
                    this.СвПриостЛицField = value;
                    this.RaisePropertyChanged("СвПриостЛиц");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object)(propertyChanged) != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ГРНИПДатаТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    [System.SerializableAttribute()]
    public class ГРНИПДатаТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНИПField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаЗаписиField;
        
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

        public string ГРНИП {
            get {
                return this.ГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПField, value) != true)) {
                    this.ГРНИПField = value;
                    this.RaisePropertyChanged("ГРНИП");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object)(propertyChanged) != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ГородТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    [System.SerializableAttribute()]
    public class ГородТип2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;   

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимГородField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТипГородField;
        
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

        public string НаимГород {
            get {
                return this.НаимГородField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимГородField, value) != true)) {
                    this.НаимГородField = value;
                    this.RaisePropertyChanged("НаимГород");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]

        public string ТипГород {
            get {
                return this.ТипГородField;
            }
            set {
                if ((object.ReferenceEquals(this.ТипГородField, value) != true)) {
                    this.ТипГородField = value;
                    this.RaisePropertyChanged("ТипГород");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object)(propertyChanged) != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }

    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="АдрРФТипВып", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    [System.SerializableAttribute()]
    public class АдрРФТипВып : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГородТип2 ГородField;
        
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
        private НаселПунктТип2 НаселПунктField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РайонТип2 РайонField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РегионТип2 РегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private УлицаТип2 УлицаField;
        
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
        
        public ГородТип2 Город {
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

        [System.Runtime.Serialization.DataMemberAttribute()]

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

        [System.Runtime.Serialization.DataMemberAttribute()]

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

        [System.Runtime.Serialization.DataMemberAttribute()]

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

        [System.Runtime.Serialization.DataMemberAttribute()]
 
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

        [System.Runtime.Serialization.DataMemberAttribute()]
       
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

        [System.Runtime.Serialization.DataMemberAttribute()]
        
        public НаселПунктТип2 НаселПункт {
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

        [System.Runtime.Serialization.DataMemberAttribute()]

        public РайонТип2 Район {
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

        [System.Runtime.Serialization.DataMemberAttribute()]

        public РегионТип2 Регион {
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

        [System.Runtime.Serialization.DataMemberAttribute()]

        public УлицаТип2 Улица {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(propertyChanged2, value));
                    propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object)(propertyChanged) != null) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
