namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛПризнНедДанДолжнФЛ признНедДанДолжнФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 решСудНедДанДолжнФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string текстНедДанДолжнФЛField;
        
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
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИсправField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИсправField, value) != true)) {
                    this.гРНДатаИсправField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛПризнНедДанДолжнФЛ ПризнНедДанДолжнФЛ {
            get {
                return this.признНедДанДолжнФЛField;
            }
            set {
                if ((this.признНедДанДолжнФЛField.Equals(value) != true)) {
                    this.признНедДанДолжнФЛField = value;
                    this.RaisePropertyChanged("ПризнНедДанДолжнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСудНедДанДолжнФЛ {
            get {
                return this.решСудНедДанДолжнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.решСудНедДанДолжнФЛField, value) != true)) {
                    this.решСудНедДанДолжнФЛField = value;
                    this.RaisePropertyChanged("РешСудНедДанДолжнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстНедДанДолжнФЛ {
            get {
                return this.текстНедДанДолжнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.текстНедДанДолжнФЛField, value) != true)) {
                    this.текстНедДанДолжнФЛField = value;
                    this.RaisePropertyChanged("ТекстНедДанДолжнФЛ");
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
