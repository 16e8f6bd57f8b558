namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНомТелТип", Namespace="")]
    [System.SerializableAttribute()]
    public class СвНомТелТип : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомТелField;
        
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
        public string НомТел {
            get {
                return this.НомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.НомТелField, value) != true)) {
                    this.НомТелField = value;
                    this.RaisePropertyChanged("НомТел");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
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
