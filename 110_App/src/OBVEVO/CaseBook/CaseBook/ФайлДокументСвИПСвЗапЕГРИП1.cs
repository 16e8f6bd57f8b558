namespace OBVEVO.CaseBook.CaseBook
{


    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвЗапЕГРИП", Namespace="")]
    public class ФайлДокументСвИПСвЗапЕГРИП1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ДатаЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИдЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ВидЗапТип ВидЗапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегОргТип СвРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСведПредДок1[] СведПредДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСвид1[] СвСвидField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаИспрПред ГРНИПДатаИспрПредField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред ГРНИПДатаНедПредField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап1 СвСтатусЗапField;
        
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ДатаЗап {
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
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ВидЗапТип ВидЗап {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public СвРегОргТип СвРегОрг {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public ФайлДокументСвИПСвЗапЕГРИПСведПредДок1[] СведПредДок {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public ФайлДокументСвИПСвЗапЕГРИПСвСвид1[] СвСвид {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаИспрПред ГРНИПДатаИспрПред {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред ГРНИПДатаНедПред {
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
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап1 СвСтатусЗап {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
