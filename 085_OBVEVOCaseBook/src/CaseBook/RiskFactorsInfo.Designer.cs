namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    public partial class RiskFactorsInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        public partial class DisqualifiedChiefsFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.DisqualifiedChiefsFactor.DisqualifiedChiefInfo", Namespace="")]
            public partial class DisqualifiedChiefInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private string administrativeCodeClauseField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<System.DateTime> disqualificationExpirationDateField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<System.DateTime> disqualificationStartDateField;

                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private string innField;

                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private string nameField;

                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public string AdministrativeCodeClause {
                    get {
                        return this.administrativeCodeClauseField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.administrativeCodeClauseField, value) != true)) {
                            this.administrativeCodeClauseField = value;
                            this.RaisePropertyChanged("AdministrativeCodeClause");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<System.DateTime> DisqualificationExpirationDate {
                    get {
                        return this.disqualificationExpirationDateField;
                    }
                    set {
                        if ((this.disqualificationExpirationDateField.Equals(value) != true)) {
                            this.disqualificationExpirationDateField = value;
                            this.RaisePropertyChanged("DisqualificationExpirationDate");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<System.DateTime> DisqualificationStartDate {
                    get {
                        return this.disqualificationStartDateField;
                    }
                    set {
                        if ((this.disqualificationStartDateField.Equals(value) != true)) {
                            this.disqualificationStartDateField = value;
                            this.RaisePropertyChanged("DisqualificationStartDate");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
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

                [System.Runtime.Serialization.DataMemberAttribute()]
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
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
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
        
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.DisqualifiedExecutiveFactor", Namespace="")]
        public partial class DisqualifiedExecutiveFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private bool hasDisqualifiedPersonsInExecutiveField;

            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
            
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public bool HasDisqualifiedPersonsInExecutive {
                get {
                    return this.hasDisqualifiedPersonsInExecutiveField;
                }
                set {
                    if ((this.hasDisqualifiedPersonsInExecutiveField.Equals(value) != true)) {
                        this.hasDisqualifiedPersonsInExecutiveField = value;
                        this.RaisePropertyChanged("HasDisqualifiedPersonsInExecutive");
                    }
                }
            }
            
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    do {
                        PropertyChanged = handler;
                        System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                        handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                    }
                    while ((object)handler != PropertyChanged);
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    do {
                        PropertyChanged = handler;
                        System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                        handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                    }
                    while ((object)handler != PropertyChanged);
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
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassChiefsFactor", Namespace="")]
        public partial class MassChiefsFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookAccurate casebookAccurateField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookPossible casebookPossibleField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassChiefsFactor.MassChiefsFns fnsField;

            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
            
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookAccurate CasebookAccurate {
                get {
                    return this.casebookAccurateField;
                }
                set {
                    if ((object.ReferenceEquals(this.casebookAccurateField, value) != true)) {
                        this.casebookAccurateField = value;
                        this.RaisePropertyChanged("CasebookAccurate");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookPossible CasebookPossible {
                get {
                    return this.casebookPossibleField;
                }
                set {
                    if ((object.ReferenceEquals(this.casebookPossibleField, value) != true)) {
                        this.casebookPossibleField = value;
                        this.RaisePropertyChanged("CasebookPossible");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassChiefsFactor.MassChiefsFns Fns {
                get {
                    return this.fnsField;
                }
                set {
                    if ((object.ReferenceEquals(this.fnsField, value) != true)) {
                        this.fnsField = value;
                        this.RaisePropertyChanged("Fns");
                    }
                }
            }
            
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    do {
                        PropertyChanged = handler;
                        System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                        handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                    }
                    while ((object)handler != PropertyChanged);
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    do {
                        PropertyChanged = handler;
                        System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                        handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                    }
                    while ((object)handler != PropertyChanged);
                }
            }
            
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookAccurate", Namespace="")]
            public partial class MassChiefsCasebookAccurate : RiskFactorsInfo.MassChiefsFactor.MassChiefsGroup {
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookPossible", Namespace="")]
            public partial class MassChiefsCasebookPossible : RiskFactorsInfo.MassChiefsFactor.MassChiefsGroup {
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassChiefsFactor.MassChiefsFns", Namespace="")]
            public partial class MassChiefsFns : RiskFactorsInfo.MassChiefsFactor.MassChiefsGroup {
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassChiefsFactor.MassChiefsGroup", Namespace="")]
            [System.Runtime.Serialization.KnownTypeAttribute(typeof(RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookPossible))]
            [System.Runtime.Serialization.KnownTypeAttribute(typeof(RiskFactorsInfo.MassChiefsFactor.MassChiefsFns))]
            [System.Runtime.Serialization.KnownTypeAttribute(typeof(RiskFactorsInfo.MassChiefsFactor.MassChiefsCasebookAccurate))]
            public partial class MassChiefsGroup : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private RiskFactorsInfo.MassChiefsFactor.MassChiefInfo[] chiefsField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private int countField;

                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public RiskFactorsInfo.MassChiefsFactor.MassChiefInfo[] Chiefs {
                    get {
                        return this.chiefsField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.chiefsField, value) != true)) {
                            this.chiefsField = value;
                            this.RaisePropertyChanged("Chiefs");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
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
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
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
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassChiefsFactor.MassChiefInfo", Namespace="")]
            public partial class MassChiefInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private int countField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private string innField;

                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private string nameField;

                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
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
                
                [System.Runtime.Serialization.DataMemberAttribute()]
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
                
                [System.Runtime.Serialization.DataMemberAttribute()]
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
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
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
        
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassFoundersFactor", Namespace="")]
        public partial class MassFoundersFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookAccurate casebookAccurateField;

            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookPossible casebookPossibleField;

            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassFoundersFactor.MassFoundersFns fnsField;

            [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
            private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;

            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }

            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookAccurate CasebookAccurate {
                get {
                    return this.casebookAccurateField;
                }
                set {
                    if ((object.ReferenceEquals(this.casebookAccurateField, value) != true)) {
                        this.casebookAccurateField = value;
                        this.RaisePropertyChanged("CasebookAccurate");
                    }
                }
            }

            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookPossible CasebookPossible {
                get {
                    return this.casebookPossibleField;
                }
                set {
                    if ((object.ReferenceEquals(this.casebookPossibleField, value) != true)) {
                        this.casebookPossibleField = value;
                        this.RaisePropertyChanged("CasebookPossible");
                    }
                }
            }

            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassFoundersFactor.MassFoundersFns Fns {
                get {
                    return this.fnsField;
                }
                set {
                    if ((object.ReferenceEquals(this.fnsField, value) != true)) {
                        this.fnsField = value;
                        this.RaisePropertyChanged("Fns");
                    }
                }
            }

            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                add {
                    System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    do {
                        PropertyChanged = handler;
                        System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                        handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                    }
                    while ((object)handler != PropertyChanged);
                }
                remove {
                    System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                    System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    do {
                        PropertyChanged = handler;
                        System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                        handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                    }
                    while ((object)handler != PropertyChanged);
                }
            }

            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }

            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookAccurate", Namespace="")]
            public partial class MassFoundersCasebookAccurate : RiskFactorsInfo.MassFoundersFactor.MassFoundersGroup {
            }

            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookPossible", Namespace="")]
            public partial class MassFoundersCasebookPossible : RiskFactorsInfo.MassFoundersFactor.MassFoundersGroup {
            }

            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassFoundersFactor.MassFoundersFns", Namespace="")]
            public partial class MassFoundersFns : RiskFactorsInfo.MassFoundersFactor.MassFoundersGroup {
            }

            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.MassFoundersFactor.MassFoundersGroup", Namespace="")]
            [System.Runtime.Serialization.KnownTypeAttribute(typeof(RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookPossible))]
            [System.Runtime.Serialization.KnownTypeAttribute(typeof(RiskFactorsInfo.MassFoundersFactor.MassFoundersFns))]
            [System.Runtime.Serialization.KnownTypeAttribute(typeof(RiskFactorsInfo.MassFoundersFactor.MassFoundersCasebookAccurate))]
            public partial class MassFoundersGroup : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private int countField;

                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private RiskFactorsInfo.MassFoundersFactor.MassFounderInfo[] foundersField;

                [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
                private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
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
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public RiskFactorsInfo.MassFoundersFactor.MassFounderInfo[] Founders {
                    get {
                        return this.foundersField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.foundersField, value) != true)) {
                            this.foundersField = value;
                            this.RaisePropertyChanged("Founders");
                        }
                    }
                }

                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
                    add {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
                    }
                    remove {
                        System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                        System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                        do {
                            PropertyChanged = handler;
                            System.ComponentModel.PropertyChangedEventHandler value2 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(PropertyChanged, value)));
                            handler = System.Threading.Interlocked.CompareExchange<System.ComponentModel.PropertyChangedEventHandler>(ref this.PropertyChangedEvent, value2, PropertyChanged);
                        }
                        while ((object)handler != PropertyChanged);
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
    }
}
#pragma warning restore 1591
