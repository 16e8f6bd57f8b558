namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    /// <summary>
    /// Сведения о наличии филиалов юридического лица
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвПодразд", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвПодразд1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПодраздСвПредстав1[] СвПредставField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПодраздСвФилиал1[] СвФилиалField;
        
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
        /// Сведения о наличии представительства юридического лица
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПодраздСвПредстав1[] СвПредстав {
            get {
                return this.СвПредставField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПредставField, value) != true)) {
                    this.СвПредставField = value;
                    this.RaisePropertyChanged("СвПредстав");
                }
            }
        }
        
        /// <summary>
        /// Сведения о наличии филиала юридического лица
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПодраздСвФилиал1[] СвФилиал {
            get {
                return this.СвФилиалField;
            }
            set {
                if ((object.ReferenceEquals(this.СвФилиалField, value) != true)) {
                    this.СвФилиалField = value;
                    this.RaisePropertyChanged("СвФилиал");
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
