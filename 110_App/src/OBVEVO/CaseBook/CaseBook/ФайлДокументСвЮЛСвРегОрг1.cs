namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    /// <summary>
    /// Сведения о налоговом органе, в котором юридическое лицо состоит на налоговом учете
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРегОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРегОрг1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string АдрРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодНОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимНОField;
        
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
        /// Адрес регистрирующего органа
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string АдрРО {
            get {
                return this.АдрРОField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрРОField, value) != true)) {
                    this.АдрРОField = value;
                    this.RaisePropertyChanged("АдрРО");
                }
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
        /// Код налогового органа
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string КодНО {
            get {
                return this.КодНОField;
            }
            set {
                if ((object.ReferenceEquals(this.КодНОField, value) != true)) {
                    this.КодНОField = value;
                    this.RaisePropertyChanged("КодНО");
                }
            }
        }
        
        /// <summary>
        /// Наименование налогового органа
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимНО {
            get {
                return this.НаимНОField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимНОField, value) != true)) {
                    this.НаимНОField = value;
                    this.RaisePropertyChanged("НаимНО");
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
