namespace OBVEVO.CaseBook.CaseBook {
    public partial class RiskFactorsInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        public partial class TaxDebtFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            /// <summary>
            /// Occurs when a property value changes.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
            }
    
            /// <summary>
            /// Raises this object's PropertyChanged event.
            /// </summary>
            /// <param name="propertyName">The property that has a new value.</param>
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
        }
        
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.UnfairSuppliersFactor", Namespace="")]
        public class UnfairSuppliersFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private int countField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.UnfairSuppliersFactor.UnfairSupplierRecord[] recordsField;
            
            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
            
            /// <summary>
            /// Gets or sets structure that contains extra data.
            /// </summary>
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public int Count {
                get {
                    return this.countField;
                }
                set {
                    if ((this.countField.Equals(value) != true)) {
                        this.countField = value;
                        this.RaisePropertyChanged("Count");
                    }
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.UnfairSuppliersFactor.UnfairSupplierRecord[] Records {
                get {
                    return this.recordsField;
                }
                set {
                    if ((this.recordsField != value)) {
                        this.recordsField = value;
                        this.RaisePropertyChanged("Records");
                    }
                }
            }
            
            /// <summary>
            /// Occurs when a property value changes.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
            }
    
            /// <summary>
            /// Raises this object's PropertyChanged event.
            /// </summary>
            /// <param name="propertyName">The property that has a new value.</param>
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.UnfairSuppliersFactor.UnfairSupplierRecord", Namespace="")]
            public class UnfairSupplierRecord : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<System.DateTime> registerExcludeDateField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<System.DateTime> registerIncludeDateField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string registerNumberField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string registerReasonField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string registererField;
                
                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
                
                /// <summary>
                /// Gets or sets structure that contains extra data.
                /// </summary>
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<System.DateTime> RegisterExcludeDate {
                    get {
                        return this.registerExcludeDateField;
                    }
                    set {
                        if ((this.registerExcludeDateField.Equals(value) != true)) {
                            this.registerExcludeDateField = value;
                            this.RaisePropertyChanged("RegisterExcludeDate");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<System.DateTime> RegisterIncludeDate {
                    get {
                        return this.registerIncludeDateField;
                    }
                    set {
                        if ((this.registerIncludeDateField.Equals(value) != true)) {
                            this.registerIncludeDateField = value;
                            this.RaisePropertyChanged("RegisterIncludeDate");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string RegisterNumber {
                    get {
                        return this.registerNumberField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.registerNumberField, value) != true)) {
                            this.registerNumberField = value;
                            this.RaisePropertyChanged("RegisterNumber");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string RegisterReason {
                    get {
                        return this.registerReasonField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.registerReasonField, value) != true)) {
                            this.registerReasonField = value;
                            this.RaisePropertyChanged("RegisterReason");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Registerer {
                    get {
                        return this.registererField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.registererField, value) != true)) {
                            this.registererField = value;
                            this.RaisePropertyChanged("Registerer");
                        }
                    }
                }
                
                /// <summary>
                /// Occurs when a property value changes.
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                        System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                        do {
                            prevPropertyChanged = propertyChanged;
                            System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                            propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                        }
                        while ((propertyChanged != prevPropertyChanged));
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                        System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                        do {
                            prevPropertyChanged = propertyChanged;
                            System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                            propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                        }
                        while ((propertyChanged != prevPropertyChanged));
                    }
                }
        
                /// <summary>
                /// Raises this object's PropertyChanged event.
                /// </summary>
                /// <param name="propertyName">The property that has a new value.</param>
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }
        
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.BankruptOrganizationFactor", Namespace="")]
        public class BankruptOrganizationFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.BankruptOrganizationFactor.BankruptOrganizationInfo bankruptOrganizationField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private bool isBankruptOrganizationField;
            
            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
            
            /// <summary>
            /// Gets or sets structure that contains extra data.
            /// </summary>
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.BankruptOrganizationFactor.BankruptOrganizationInfo BankruptOrganization {
                get {
                    return this.bankruptOrganizationField;
                }
                set {
                    if ((this.bankruptOrganizationField != value)) {
                        this.bankruptOrganizationField = value;
                        this.RaisePropertyChanged("BankruptOrganization");
                    }
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public bool IsBankruptOrganization {
                get {
                    return this.isBankruptOrganizationField;
                }
                set {
                    if ((this.isBankruptOrganizationField.Equals(value) != true)) {
                        this.isBankruptOrganizationField = value;
                        this.RaisePropertyChanged("IsBankruptOrganization");
                    }
                }
            }
            
            /// <summary>
            /// Occurs when a property value changes.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
            }
    
            /// <summary>
            /// Raises this object's PropertyChanged event.
            /// </summary>
            /// <param name="propertyName">The property that has a new value.</param>
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.BankruptOrganizationFactor.BankruptOrganizationInfo", Namespace="")]
            public class BankruptOrganizationInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private int bankruptStateIdField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string bankruptStateNameField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Guid caseIdField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string caseNumberField;
                
                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
                
                /// <summary>
                /// Gets or sets structure that contains extra data.
                /// </summary>
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public int BankruptStateId {
                    get {
                        return this.bankruptStateIdField;
                    }
                    set {
                        if ((this.bankruptStateIdField.Equals(value) != true)) {
                            this.bankruptStateIdField = value;
                            this.RaisePropertyChanged("BankruptStateId");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string BankruptStateName {
                    get {
                        return this.bankruptStateNameField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.bankruptStateNameField, value) != true)) {
                            this.bankruptStateNameField = value;
                            this.RaisePropertyChanged("BankruptStateName");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public System.Guid CaseId {
                    get {
                        return this.caseIdField;
                    }
                    set {
                        if ((this.caseIdField.Equals(value) != true)) {
                            this.caseIdField = value;
                            this.RaisePropertyChanged("CaseId");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string CaseNumber {
                    get {
                        return this.caseNumberField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.caseNumberField, value) != true)) {
                            this.caseNumberField = value;
                            this.RaisePropertyChanged("CaseNumber");
                        }
                    }
                }
                
                /// <summary>
                /// Occurs when a property value changes.
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                        System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                        do {
                            prevPropertyChanged = propertyChanged;
                            System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                            propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                        }
                        while ((propertyChanged != prevPropertyChanged));
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                        System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                        do {
                            prevPropertyChanged = propertyChanged;
                            System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                            propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                        }
                        while ((propertyChanged != prevPropertyChanged));
                    }
                }
        
                /// <summary>
                /// Raises this object's PropertyChanged event.
                /// </summary>
                /// <param name="propertyName">The property that has a new value.</param>
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }
        
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.BankruptAffiliatedOrganizationsFactor", Namespace="")]
        public class BankruptAffiliatedOrganizationsFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.BankruptAffiliatedOrganizationsFactor.BankruptAffiliatedOrganizationInfo[] bankruptAffiliatedOrganizationsField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private int countField;
            
            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
            
            /// <summary>
            /// Gets or sets structure that contains extra data.
            /// </summary>
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.BankruptAffiliatedOrganizationsFactor.BankruptAffiliatedOrganizationInfo[] BankruptAffiliatedOrganizations {
                get {
                    return this.bankruptAffiliatedOrganizationsField;
                }
                set {
                    if ((this.bankruptAffiliatedOrganizationsField != value)) {
                        this.bankruptAffiliatedOrganizationsField = value;
                        this.RaisePropertyChanged("BankruptAffiliatedOrganizations");
                    }
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public int Count {
                get {
                    return this.countField;
                }
                set {
                    if ((this.countField.Equals(value) != true)) {
                        this.countField = value;
                        this.RaisePropertyChanged("Count");
                    }
                }
            }
            
            /// <summary>
            /// Occurs when a property value changes.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
            }
    
            /// <summary>
            /// Raises this object's PropertyChanged event.
            /// </summary>
            /// <param name="propertyName">The property that has a new value.</param>
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.BankruptAffiliatedOrganizationsFactor.BankruptAffiliatedOrganizatio" +
                "nInfo", Namespace="")]
            public class BankruptAffiliatedOrganizationInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private int bankruptStateIdField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string bankruptStateNameField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Guid caseIdField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string caseNumberField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string innField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string nameField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string ogrnField;
                
                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
                
                /// <summary>
                /// Gets or sets structure that contains extra data.
                /// </summary>
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public int BankruptStateId {
                    get {
                        return this.bankruptStateIdField;
                    }
                    set {
                        if ((this.bankruptStateIdField.Equals(value) != true)) {
                            this.bankruptStateIdField = value;
                            this.RaisePropertyChanged("BankruptStateId");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string BankruptStateName {
                    get {
                        return this.bankruptStateNameField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.bankruptStateNameField, value) != true)) {
                            this.bankruptStateNameField = value;
                            this.RaisePropertyChanged("BankruptStateName");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public System.Guid CaseId {
                    get {
                        return this.caseIdField;
                    }
                    set {
                        if ((this.caseIdField.Equals(value) != true)) {
                            this.caseIdField = value;
                            this.RaisePropertyChanged("CaseId");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string CaseNumber {
                    get {
                        return this.caseNumberField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.caseNumberField, value) != true)) {
                            this.caseNumberField = value;
                            this.RaisePropertyChanged("CaseNumber");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Inn {
                    get {
                        return this.innField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.innField, value) != true)) {
                            this.innField = value;
                            this.RaisePropertyChanged("Inn");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Name {
                    get {
                        return this.nameField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.nameField, value) != true)) {
                            this.nameField = value;
                            this.RaisePropertyChanged("Name");
                        }
                    }
                }
                
                [global::System.Runtime.Serialization.DataMemberAttribute()]
                public string Ogrn {
                    get {
                        return this.ogrnField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.ogrnField, value) != true)) {
                            this.ogrnField = value;
                            this.RaisePropertyChanged("Ogrn");
                        }
                    }
                }
                
                /// <summary>
                /// Occurs when a property value changes.
                /// </summary>
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                        System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                        do {
                            prevPropertyChanged = propertyChanged;
                            System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                            propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                        }
                        while ((propertyChanged != prevPropertyChanged));
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                        System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                        do {
                            prevPropertyChanged = propertyChanged;
                            System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                            propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                        }
                        while ((propertyChanged != prevPropertyChanged));
                    }
                }
        
                /// <summary>
                /// Raises this object's PropertyChanged event.
                /// </summary>
                /// <param name="propertyName">The property that has a new value.</param>
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }
        
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.FnsBankruptFoundersFactor", Namespace="")]
        public partial class FnsBankruptFoundersFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private int countField;
            
            [global::System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.FnsBankruptFoundersFactor.FnsBankruptFounderInfo[] fnsBankruptFoundersField;
            
            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
            
            /// <summary>
            /// Gets or sets structure that contains extra data.
            /// </summary>
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public int Count {
                get {
                    return this.countField;
                }
                set {
                    if ((this.countField.Equals(value) != true)) {
                        this.countField = value;
                        this.RaisePropertyChanged("Count");
                    }
                }
            }
            
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.FnsBankruptFoundersFactor.FnsBankruptFounderInfo[] FnsBankruptFounders {
                get {
                    return this.fnsBankruptFoundersField;
                }
                set {
                    if ((this.fnsBankruptFoundersField != value)) {
                        this.fnsBankruptFoundersField = value;
                        this.RaisePropertyChanged("FnsBankruptFounders");
                    }
                }
            }
            
            /// <summary>
            /// Occurs when a property value changes.
            /// </summary>
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                    System.ComponentModel.PropertyChangedEventHandler prevPropertyChanged;
                    do {
                        prevPropertyChanged = propertyChanged;
                        System.ComponentModel.PropertyChangedEventHandler newPropertyChanged = ((System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(prevPropertyChanged, value)));
                        propertyChanged = global::System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, newPropertyChanged, prevPropertyChanged);
                    }
                    while ((propertyChanged != prevPropertyChanged));
                }
            }
    
            /// <summary>
            /// Raises this object's PropertyChanged event.
            /// </summary>
            /// <param name="propertyName">The property that has a new value.</param>
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.FnsBankruptFoundersFactor.FnsBankruptFounderInfo", Namespace="")]
            public partial class FnsBankruptFounderInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private int bankruptStateIdField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string bankruptStateNameField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Guid caseIdField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string caseNumberField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string innField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string nameField;
                
                [global::System.Runtime.Serialization.OptionalFieldAttribute()]
                private string ogrnField;
                
                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
                
                /// <summary>
                /// Gets or sets structure that contains extra data.
                /// </summary>
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
            }
        }
    }
}
