namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// Класс, описывающий сведения о недостоверности данных об управляющей организации
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОрг : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОргПризнНедДанУпрОрг ПризнНедДанУпрОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 РешСудНедДанУпрОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ТекстНедДанУпрОргField;
        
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
        public ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОргПризнНедДанУпрОрг ПризнНедДанУпрОрг {
            get {
                return this.ПризнНедДанУпрОргField;
            }
            set {
                if ((this.ПризнНедДанУпрОргField.Equals(value) != true)) {
                    this.ПризнНедДанУпрОргField = value;
                    this.RaisePropertyChanged("ПризнНедДанУпрОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСудНедДанУпрОрг {
            get {
                return this.РешСудНедДанУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.РешСудНедДанУпрОргField, value) != true)) {
                    this.РешСудНедДанУпрОргField = value;
                    this.RaisePropertyChanged("РешСудНедДанУпрОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстНедДанУпрОрг {
            get {
                return this.ТекстНедДанУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.ТекстНедДанУпрОргField, value) != true)) {
                    this.ТекстНедДанУпрОргField = value;
                    this.RaisePropertyChanged("ТекстНедДанУпрОрг");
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
