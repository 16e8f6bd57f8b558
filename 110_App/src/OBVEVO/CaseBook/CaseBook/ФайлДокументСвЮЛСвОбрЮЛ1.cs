namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    /// <summary>
    /// Сведения об образовании юридического лица
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвОбрЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвОбрЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ОГРНField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ1 СпОбрЮЛField;
        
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
        /// Дата выдачи свидетельства о государственной регистрации в связи с созданием юридического лица
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОГРН {
            get {
                return this.ДатаОГРНField;
            }
            set {
                if ((this.ДатаОГРНField.Equals(value) != true)) {
                    this.ДатаОГРНField = value;
                    this.RaisePropertyChanged("ДатаОГРН");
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
        /// Сведения об организации, выдавшей свидетельство о государственной регистрации (далее - регистрирующий орган)
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРО {
            get {
                return this.НаимРОField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимРОField, value) != true)) {
                    this.НаимРОField = value;
                    this.RaisePropertyChanged("НаимРО");
                }
            }
        }
        
        /// <summary>
        /// Основной государственный регистрационный номер
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОГРН {
            get {
                return this.ОГРНField;
            }
            set {
                if ((object.ReferenceEquals(this.ОГРНField, value) != true)) {
                    this.ОГРНField = value;
                    this.RaisePropertyChanged("ОГРН");
                }
            }
        }
        
        /// <summary>
        /// Регистрационный номер
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНом {
            get {
                return this.РегНомField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомField, value) != true)) {
                    this.РегНомField = value;
                    this.RaisePropertyChanged("РегНом");
                }
            }
        }
        
        /// <summary>
        /// Сведения об образовании юридического лица путем создания
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвОбрЮЛСпОбрЮЛ1 СпОбрЮЛ {
            get {
                return this.СпОбрЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СпОбрЮЛField, value) != true)) {
                    this.СпОбрЮЛField = value;
                    this.RaisePropertyChanged("СпОбрЮЛ");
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
