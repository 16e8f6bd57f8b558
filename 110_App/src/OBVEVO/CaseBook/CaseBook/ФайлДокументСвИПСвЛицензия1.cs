namespace OBVEVO.CaseBook.CaseBook
{


    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЛицензия", Namespace="")]
    public class ФайлДокументСвИПСвЛицензия1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ВидЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаНачЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОкончЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string СерЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] НаимЛицВидДеятField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] МестоДейстЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ЛицОргВыдЛицField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНИПДатаТип1 ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЛицензияСвПриостЛиц1 СвПриостЛицField;
        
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
        public string ВидЛиц {
            get {
                return this.ВидЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидЛицField, value) != true)) {
                    this.ВидЛицField = value;
                    this.RaisePropertyChanged("ВидЛиц");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаЛиц {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаНачЛиц {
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
        
        /// <remarks/>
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
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СерЛиц {
            get {
                return this.СерЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.СерЛицField, value) != true)) {
                    this.СерЛицField = value;
                    this.RaisePropertyChanged("СерЛиц");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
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
        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=11)]
        public ФайлДокументСвИПСвЛицензияСвПриостЛиц1 СвПриостЛиц {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
