namespace OBVEVO.CaseBook.CaseBook
{


    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвРегПФ", Namespace="")]
    public class ФайлДокументСвИПСвРегПФ1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвРегПФСвОргПФ1 СвОргПФField;
        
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомПФ {
            get {
                return this.РегНомПФField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомПФField, value) != true)) {
                    this.РегНомПФField = value;
                    this.RaisePropertyChanged("РегНомПФ");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвИПСвРегПФСвОргПФ1 СвОргПФ {
            get {
                return this.СвОргПФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОргПФField, value) != true)) {
                    this.СвОргПФField = value;
                    this.RaisePropertyChanged("СвОргПФ");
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
