namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="РегионТип", Namespace="")]
    public partial class РегионТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимРегионField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТипРегионField;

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

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипРегион {
            get {
                return this.ТипРегионField;
            }
            set {
                if ((object.ReferenceEquals(this.ТипРегионField, value) != true)) {
                    this.ТипРегионField = value;
                    this.RaisePropertyChanged("ТипРегион");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="РайонТип", Namespace="")]
    public partial class РайонТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимРайонField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТипРайонField;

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
        public string НаимРайон {
            get {
                return this.НаимРайонField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимРайонField, value) != true)) {
                    this.НаимРайонField = value;
                    this.RaisePropertyChanged("НаимРайон");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипРайон {
            get {
                return this.ТипРайонField;
            }
            set {
                if ((object.ReferenceEquals(this.ТипРайонField, value) != true)) {
                    this.ТипРайонField = value;
                    this.RaisePropertyChanged("ТипРайон");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ГородТип", Namespace="")]
    public partial class ГородТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимГородField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТипГородField;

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

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="НаселПунктТип", Namespace="")]
    public partial class НаселПунктТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимНаселПунктField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТипНаселПунктField;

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
        public string НаимНаселПункт {
            get {
                return this.НаимНаселПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимНаселПунктField, value) != true)) {
                    this.НаимНаселПунктField = value;
                    this.RaisePropertyChanged("НаимНаселПункт");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипНаселПункт {
            get {
                return this.ТипНаселПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.ТипНаселПунктField, value) != true)) {
                    this.ТипНаселПунктField = value;
                    this.RaisePropertyChanged("ТипНаселПункт");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="УлицаТип", Namespace="")]
    public partial class УлицаТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимУлицаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТипУлицаField;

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
        public string НаимУлица {
            get {
                return this.НаимУлицаField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимУлицаField, value) != true)) {
                    this.НаимУлицаField = value;
                    this.RaisePropertyChanged("НаимУлица");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипУлица {
            get {
                return this.ТипУлицаField;
            }
            set {
                if ((object.ReferenceEquals(this.ТипУлицаField, value) != true)) {
                    this.ТипУлицаField = value;
                    this.RaisePropertyChanged("ТипУлица");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="РешСудТип", Namespace="")]
    public partial class РешСудТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимСудаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомерField;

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
        public System.DateTime Дата {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСуда {
            get {
                return this.НаимСудаField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСудаField, value) != true)) {
                    this.НаимСудаField = value;
                    this.RaisePropertyChanged("НаимСуда");
                }
            }
        }
        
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

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ", Namespace="")]
    public partial class ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодСпОбрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимСпОбрЮЛField;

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
        public string КодСпОбрЮЛ {
            get {
                return this.КодСпОбрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.КодСпОбрЮЛField, value) != true)) {
                    this.КодСпОбрЮЛField = value;
                    this.RaisePropertyChanged("КодСпОбрЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСпОбрЮЛ {
            get {
                return this.НаимСпОбрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСпОбрЮЛField, value) != true)) {
                    this.НаимСпОбрЮЛField = value;
                    this.RaisePropertyChanged("НаимСпОбрЮЛ");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвСтатусСвСтатус", Namespace="")]
    public partial class ФайлДокументСвЮЛСвСтатусСвСтатус : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодСтатусЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимСтатусЮЛField;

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
        public string КодСтатусЮЛ {
            get {
                return this.КодСтатусЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.КодСтатусЮЛField, value) != true)) {
                    this.КодСтатусЮЛField = value;
                    this.RaisePropertyChanged("КодСтатусЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтатусЮЛ {
            get {
                return this.НаимСтатусЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСтатусЮЛField, value) != true)) {
                    this.НаимСтатусЮЛField = value;
                    this.RaisePropertyChanged("НаимСтатусЮЛ");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ", Namespace="")]
    public partial class ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаПубликацииField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаРешField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомерЖурналаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомерРешField;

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
        public System.DateTime ДатаПубликации {
            get {
                return this.ДатаПубликацииField;
            }
            set {
                if ((this.ДатаПубликацииField.Equals(value) != true)) {
                    this.ДатаПубликацииField = value;
                    this.RaisePropertyChanged("ДатаПубликации");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаРеш {
            get {
                return this.ДатаРешField;
            }
            set {
                if ((this.ДатаРешField.Equals(value) != true)) {
                    this.ДатаРешField = value;
                    this.RaisePropertyChanged("ДатаРеш");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомерЖурнала {
            get {
                return this.НомерЖурналаField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерЖурналаField, value) != true)) {
                    this.НомерЖурналаField = value;
                    this.RaisePropertyChanged("НомерЖурнала");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомерРеш {
            get {
                return this.НомерРешField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерРешField, value) != true)) {
                    this.НомерРешField = value;
                    this.RaisePropertyChanged("НомерРеш");
                }
            }
        }

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler priorHandler;
                System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                do {
                    priorHandler = handler;
                    System.ComponentModel.PropertyChangedEventHandler newHandler = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(priorHandler, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, newHandler, priorHandler);
                }
                while ((object.ReferenceEquals(handler, priorHandler) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
