namespace OBVEVO.CaseBook.CaseBook
{


    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвУчетНО", Namespace="")]
    public class ФайлДокументСвИПСвУчетНО1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаПостУчField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвУчетНОСвНО1 СвНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаИспрField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаПостУч {
            get {
                return this.ДатаПостУчField;
            }
            set {
                if ((this.ДатаПостУчField.Equals(value) != true)) {
                    this.ДатаПостУчField = value;
                    this.RaisePropertyChanged("ДатаПостУч");
                }
            }
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвУчетНОСвНО1 СвНО {
            get {
                return this.СвНОField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНОField, value) != true)) {
                    this.СвНОField = value;
                    this.RaisePropertyChanged("СвНО");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ГРНИПДатаТип1 ГРНИПДата {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНИПДатаТип1 ГРНИПДатаИспр {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
