namespace OBVEVO.CaseBook.CaseBook
{


    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвИПСвОКВЭД", Namespace="")]
    public class ФайлДокументСвИПСвОКВЭД1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвОКВЭДСвОКВЭДОсн СвОКВЭДОснField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвИПСвОКВЭДСвОКВЭДДоп[] СвОКВЭДДопField;
        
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
        public ФайлДокументСвИПСвОКВЭДСвОКВЭДОсн СвОКВЭДОсн {
            get {
                return this.СвОКВЭДОснField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОКВЭДОснField, value) != true)) {
                    this.СвОКВЭДОснField = value;
                    this.RaisePropertyChanged("СвОКВЭДОсн");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public ФайлДокументСвИПСвОКВЭДСвОКВЭДДоп[] СвОКВЭДДоп {
            get {
                return this.СвОКВЭДДопField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОКВЭДДопField, value) != true)) {
                    this.СвОКВЭДДопField = value;
                    this.RaisePropertyChanged("СвОКВЭДДоп");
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
