namespace OBVEVO.CaseBook.CaseBook {

    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредитУчрЮЛРосСвРегСтарые1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИсправField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> датаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string наимРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string регНомField;
        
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
        public System.Nullable<System.DateTime> ДатаРег {
            get {
                return this.датаРегField;
            }
            set {
                if ((this.датаРегField.Equals(value) != true)) {
                    this.датаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРО {
            get {
                return this.наимРОField;
            }
            set {
                if ((object.ReferenceEquals(this.наимРОField, value) != true)) {
                    this.наимРОField = value;
                    this.RaisePropertyChanged("НаимРО");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНом {
            get {
                return this.регНомField;
            }
            set {
                if ((object.ReferenceEquals(this.регНомField, value) != true)) {
                    this.регНомField = value;
                    this.RaisePropertyChanged("РегНом");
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
