namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    /// <summary>
    /// Сведения о прекращении юридического лица
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвПрекрЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвПрекрЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаПрекрЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегОргТип1 СвРегОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвПрекрЮЛСпПрекрЮЛ1 СпПрекрЮЛField;
        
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
        /// Дата ГРН
        /// </summary>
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
        
        /// <summary>
        /// Дата прекращения юридического лица
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаПрекрЮЛ {
            get {
                return this.ДатаПрекрЮЛField;
            }
            set {
                if ((this.ДатаПрекрЮЛField.Equals(value) != true)) {
                    this.ДатаПрекрЮЛField = value;
                    this.RaisePropertyChanged("ДатаПрекрЮЛ");
                }
            }
        }
        
        /// <summary>
        /// Сведения о регистрирующем органе
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРегОргТип1 СвРегОрг {
            get {
                return this.СвРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегОргField, value) != true)) {
                    this.СвРегОргField = value;
                    this.RaisePropertyChanged("СвРегОрг");
                }
            }
        }
        
        /// <summary>
        /// Сведения о способе прекращения юридического лица
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвПрекрЮЛСпПрекрЮЛ1 СпПрекрЮЛ {
            get {
                return this.СпПрекрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СпПрекрЮЛField, value) != true)) {
                    this.СпПрекрЮЛField = value;
                    this.RaisePropertyChanged("СпПрекрЮЛ");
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
