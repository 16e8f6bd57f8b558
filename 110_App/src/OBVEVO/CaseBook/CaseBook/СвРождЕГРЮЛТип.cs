namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// Класс, описывающий сведения о рождении физического лица
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвРождЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class СвРождЕГРЮЛТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string МестоРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРождЕГРЮЛТипПрДатаРожд ПрДатаРождField;
        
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
        public ГРНДатаТип1 ГРНДата {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.ГРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true)) {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРожд {
            get {
                return this.ДатаРождField;
            }
            set {
                if ((this.ДатаРождField.Equals(value) != true)) {
                    this.ДатаРождField = value;
                    this.RaisePropertyChanged("ДатаРожд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string МестоРожд {
            get {
                return this.МестоРождField;
            }
            set {
                if ((object.ReferenceEquals(this.МестоРождField, value) != true)) {
                    this.МестоРождField = value;
                    this.RaisePropertyChanged("МестоРожд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТипПрДатаРожд ПрДатаРожд {
            get {
                return this.ПрДатаРождField;
            }
            set {
                if ((this.ПрДатаРождField.Equals(value) != true)) {
                    this.ПрДатаРождField = value;
                    this.RaisePropertyChanged("ПрДатаРожд");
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
    
    /// <summary>
    /// Класс, описывающий сведения об удостоверении личности
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="УдЛичнЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class УдЛичнЕГРЮЛТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ВыдДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодВидДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодВыдДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимДокField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string СерНомДокField;
        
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
        public string ВыдДок {
            get {
                return this.ВыдДокField;
            }
            set {
                if ((object.ReferenceEquals(this.ВыдДокField, value) != true)) {
                    this.ВыдДокField = value;
                    this.RaisePropertyChanged("ВыдДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.ГРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИспрField, value) != true)) {
                    this.ГРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаДок {
            get {
                return this.ДатаДокField;
            }
            set {
                if ((this.ДатаДокField.Equals(value) != true)) {
                    this.ДатаДокField = value;
                    this.RaisePropertyChanged("ДатаДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодВидДок {
            get {
                return this.КодВидДокField;
            }
            set {
                if ((object.ReferenceEquals(this.КодВидДокField, value) != true)) {
                    this.КодВидДокField = value;
                    this.RaisePropertyChanged("КодВидДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодВыдДок {
            get {
                return this.КодВыдДокField;
            }
            set {
                if ((object.ReferenceEquals(this.КодВыдДокField, value) != true)) {
                    this.КодВыдДокField = value;
                    this.RaisePropertyChanged("КодВыдДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимДок {
            get {
                return this.НаимДокField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимДокField, value) != true)) {
                    this.НаимДокField = value;
                    this.RaisePropertyChanged("НаимДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string СерНомДок {
            get {
                return this.СерНомДокField;
            }
            set {
                if ((object.ReferenceEquals(this.СерНомДокField, value) != true)) {
                    this.СерНомДокField = value;
                    this.RaisePropertyChanged("СерНомДок");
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
