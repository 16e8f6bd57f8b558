namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвФЛ", Namespace="")]
    public class ФайлДокументСвИПСвФЛ1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвФЛПол1 полField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФИО1Тип1 фИОРусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФИО1Тип1 фИОЛатField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 грнипДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 грнипДатаИсprField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвФЛПол1 Пол {
            get {
                return this.полField;
            }
            set {
                if ((this.полField.Equals(value) != true)) {
                    this.полField = value;
                    this.RaisePropertyChanged("Пол");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФИО1Тип1 ФИОРус {
            get {
                return this.фИОРусField;
            }
            set {
                if ((object.ReferenceEquals(this.фИОРусField, value) != true)) {
                    this.фИОРусField = value;
                    this.RaisePropertyChanged("ФИОРус");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public ФИО1Тип1 ФИОЛат {
            get {
                return this.фИОЛатField;
            }
            set {
                if ((object.ReferenceEquals(this.фИОЛатField, value) != true)) {
                    this.фИОЛатField = value;
                    this.RaisePropertyChanged("ФИОЛат");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДата {
            get {
                return this.грнипДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.грнипДатаField, value) != true)) {
                    this.грнипДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
            get {
                return this.грнипДатаИсprField;
            }
            set {
                if ((object.ReferenceEquals(this.грнипДатаИсprField, value) != true)) {
                    this.грнипДатаИсprField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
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
