namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСведДолжнФЛСвДолжн", Namespace="")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСведДолжнФЛСвДолжн : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ВидДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимВидДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНИПField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаИсправField;
        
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
        public string ВидДолжн {
            get {
                return this.ВидДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидДолжнField, value) != true)) {
                    this.ВидДолжнField = value;
                    this.RaisePropertyChanged("ВидДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимВидДолжн {
            get {
                return this.НаимВидДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимВидДолжнField, value) != true)) {
                    this.НаимВидДолжнField = value;
                    this.RaisePropertyChanged("НаимВидДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимДолжн {
            get {
                return this.НаимДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимДолжнField, value) != true)) {
                    this.НаимДолжнField = value;
                    this.RaisePropertyChanged("НаимДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОГРНИП {
            get {
                return this.ОГРНИПField;
            }
            set {
                if ((object.ReferenceEquals(this.ОГРНИПField, value) != true)) {
                    this.ОГРНИПField = value;
                    this.RaisePropertyChanged("ОГРНИП");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ГРНДатаТип ГРНДата {
            get {
                return this.ГРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаField, value) != true)) {
                    this.ГРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
