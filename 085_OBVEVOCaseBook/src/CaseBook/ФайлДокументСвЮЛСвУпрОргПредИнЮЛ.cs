namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргПредИнЮЛ", Namespace="")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвУпрОргПредИнЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип СвНомТелField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
            get {
                return this.ГРНДатаПервField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаПервField, value) != true)) {
                    this.ГРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвФЛЕГРЮЛТип СвФЛ {
            get {
                return this.СвФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвФЛField, value) != true)) {
                    this.СвФЛField = value;
                    this.RaisePropertyChanged("СвФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public СвНомТелТип СвНомТел {
            get {
                return this.СвНомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНомТелField, value) != true)) {
                    this.СвНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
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
