namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    /// <summary>
    /// Сведения о регистрации юридического лица в территориальном органе Пенсионного фонда Российской Федерации
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРегПФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРегПФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРегПФСвОргПФ1 СвОргПФField;
        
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
        /// Дата ГРНИ
        /// </summary>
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
        
        /// <summary>
        /// Дата регистрации
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРег {
            get {
                return this.ДатаРегField;
            }
            set {
                if ((this.ДатаРегField.Equals(value) != true)) {
                    this.ДатаРегField = value;
                    this.RaisePropertyChanged("ДатаРег");
                }
            }
        }
        
        /// <summary>
        /// Регистрационный номер
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомПФ {
            get {
                return this.РегНомПФField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомПФField, value) != true)) {
                    this.РегНомПФField = value;
                    this.RaisePropertyChanged("РегНомПФ");
                }
            }
        }
        
        /// <summary>
        /// Сведения о регистрирующем ОПФР
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРегПФСвОргПФ1 СвОргПФ {
            get {
                return this.СвОргПФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОргПФField, value) != true)) {
                    this.СвОргПФField = value;
                    this.RaisePropertyChanged("СвОргПФ");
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
