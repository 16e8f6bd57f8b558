namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    /// <summary>
    /// Сведения о видах деятельности по ОКВЭД юридического лица
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвОКВЭД", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвОКВЭД1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОКВЭДТип1[] СвОКВЭДДопField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОКВЭДТип1 СвОКВЭДОснField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Сведения о дополнительных видах деятельности
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОКВЭДТип1[] СвОКВЭДДоп {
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
        
        /// <summary>
        /// Сведения об основном виде деятельности
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОКВЭДТип1 СвОКВЭДОсн {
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
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
