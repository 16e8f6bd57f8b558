namespace OBVEVO.CaseBook.CaseBook {
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРеоргСвСтатус", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРеоргСвСтатус1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string КодСтатусЮЛField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимСтатусЮЛField;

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
        public string КодСтатусЮЛ {
            get {
                return this.КодСтатусЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.КодСтатусЮЛField, value) != true)) {
                    this.КодСтатусЮЛField = value;
                    this.RaisePropertyChanged("КодСтатусЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтатусЮЛ {
            get {
                return this.НаимСтатусЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСтатусЮЛField, value) != true)) {
                    this.НаимСтатусЮЛField = value;
                    this.RaisePropertyChanged("НаимСтатусЮЛ");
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

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаИспрField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string ИННField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимЮЛПолнField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string ОГРНField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ФайлДокументСвЮЛСвРеоргСвРеоргЮЛСостЮЛпосле1 СостЮЛпослеField;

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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИНН {
            get {
                return this.ИННField;
            }
            set {
                if ((object.ReferenceEquals(this.ИННField, value) != true)) {
                    this.ИННField = value;
                    this.RaisePropertyChanged("ИНН");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимЮЛПолн {
            get {
                return this.НаимЮЛПолнField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимЮЛПолнField, value) != true)) {
                    this.НаимЮЛПолнField = value;
                    this.RaisePropertyChanged("НаимЮЛПолн");
                }
            }
        }
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвРеоргСвРеоргЮЛСостЮЛпосле1 СостЮЛпосле {
            get {
                return this.СостЮЛпослеField;
            }
            set {
                if ((this.СостЮЛпослеField.Equals(value) != true)) {
                    this.СостЮЛпослеField = value;
                    this.RaisePropertyChanged("СостЮЛпосле");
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

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвТипУставСвНПАУтвТУ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвТипУставСвНПАУтвТУ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string ВидНПАField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> ДатаНПАField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимГОУтвТУField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимНПАField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НомерНПАField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НомерПрилField;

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
        public string ВидНПА {
            get {
                return this.ВидНПАField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидНПАField, value) != true)) {
                    this.ВидНПАField = value;
                    this.RaisePropertyChanged("ВидНПА");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаНПА {
            get {
                return this.ДатаНПАField;
            }
            set {
                if ((this.ДатаНПАField.Equals(value) != true)) {
                    this.ДатаНПАField = value;
                    this.RaisePropertyChanged("ДатаНПА");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимГОУтвТУ {
            get {
                return this.НаимГОУтвТУField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимГОУтвТУField, value) != true)) {
                    this.НаимГОУтвТУField = value;
                    this.RaisePropertyChanged("НаимГОУтвТУ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимНПА {
            get {
                return this.НаимНПАField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимНПАField, value) != true)) {
                    this.НаимНПАField = value;
                    this.RaisePropertyChanged("НаимНПА");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомерНПА {
            get {
                return this.НомерНПАField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерНПАField, value) != true)) {
                    this.НомерНПАField = value;
                    this.RaisePropertyChanged("НомерНПА");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомерПрил {
            get {
                return this.НомерПрилField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерПрилField, value) != true)) {
                    this.НомерПрилField = value;
                    this.RaisePropertyChanged("НомерПрил");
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

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНомТелТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвНомТелТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НомТелField;

        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаИспрField;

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

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргСвПредЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУпрОргСвПредЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalField()]
        private string НаимПредЮЛField;

        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаИспрField;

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
        public string НаимПредЮЛ {
            get {
                return this.НаимПредЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимПредЮЛField, value) != true)) {
                    this.НаимПредЮЛField = value;
                    this.RaisePropertyChanged("НаимПредЮЛ");
                }
            }
        }
        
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

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОргПредИнЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУпрОргПредИнЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalField()]
        private АдрРФЕГРЮЛТип1 АдресМЖРФField;
        
        [System.Runtime.Serialization.OptionalField()]
        private АдрИнЕГРЮЛТип1 АдрМЖИнField;

        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаПервField;

        [System.Runtime.Serialization.OptionalField()]
        private СвФЛЕГРЮЛТип1 СвФЛField;
        
        [System.Runtime.Serialization.OptionalField()]
        private УдЛичнЕГРЮЛТип УдЛичнФЛField;
        
        [System.Runtime.Serialization.OptionalField()]
        private СвРождЕГРЮЛТип СвРождФЛField;

        [System.Runtime.Serialization.OptionalField()]
        private СвНомТелТип1 СвНомТелField;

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
        public АдрРФЕГРЮЛТип1 АдресМЖРФ {
            get {
                return this.АдресМЖРФField;
            }
            set {
                if ((object.ReferenceEquals(this.АдресМЖРФField, value) != true)) {
                    this.АдресМЖРФField = value;
                    this.RaisePropertyChanged("АдресМЖРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public АдрИнЕГРЮЛТип1 АдрМЖИн {
            get {
                return this.АдрМЖИнField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрМЖИнField, value) != true)) {
                    this.АдрМЖИнField = value;
                    this.RaisePropertyChanged("АдрМЖИн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаПерв {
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
        public СвФЛЕГРЮЛТип1 СвФЛ {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public УдЛичнЕГРЮЛТип УдЛичнФЛ {
            get {
                return this.УдЛичнФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.УдЛичнФЛField, value) != true)) {
                    this.УдЛичнФЛField = value;
                    this.RaisePropertyChanged("УдЛичнФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРождЕГРЮЛТип СвРождФЛ {
            get {
                return this.СвРождФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРождФЛField, value) != true)) {
                    this.СвРождФЛField = value;
                    this.RaisePropertyChanged("СвРождФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНомТелТип1 СвНомТел {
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

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвСтатусСвСтатус", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвСтатусСвСтатус1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string КодСтатусЮЛField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимСтатусЮЛField;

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
        public string КодСтатусЮЛ {
            get {
                return this.КодСтатусЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.КодСтатусЮЛField, value) != true)) {
                    this.КодСтатусЮЛField = value;
                    this.RaisePropertyChanged("КодСтатусЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтатусЮЛ {
            get {
                return this.НаимСтатусЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСтатусЮЛField, value) != true)) {
                    this.НаимСтатусЮЛField = value;
                    this.RaisePropertyChanged("НаимСтатусЮЛ");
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

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвСтатусСвРешИсклЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> ДатаПубликацииField;

        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> ДатаРешField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НомерЖурналаField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НомерРешField;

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
        public System.Nullable<System.DateTime> ДатаПубликации {
            get {
                return this.ДатаПубликацииField;
            }
            set {
                if ((this.ДатаПубликацииField.Equals(value) != true)) {
                    this.ДатаПубликацииField = value;
                    this.RaisePropertyChanged("ДатаПубликации");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРеш {
            get {
                return this.ДатаРешField;
            }
            set {
                if ((this.ДатаРешField.Equals(value) != true)) {
                    this.ДатаРешField = value;
                    this.RaisePropertyChanged("ДатаРеш");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомерЖурнала {
            get {
                return this.НомерЖурналаField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерЖурналаField, value) != true)) {
                    this.НомерЖурналаField = value;
                    this.RaisePropertyChanged("НомерЖурнала");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомерРеш {
            get {
                return this.НомерРешField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерРешField, value) != true)) {
                    this.НомерРешField = value;
                    this.RaisePropertyChanged("НомерРеш");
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

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвРегИнЮЛЕГРЮЛТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class СвРегИнЮЛЕГРЮЛТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string АдрСтрField;

        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаField;
        
        [System.Runtime.Serialization.OptionalField()]
        private ГРНДатаТип1 ГРНДатаИспрField;

        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимРегОргField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string НаимСтранField;

        [System.Runtime.Serialization.OptionalField()]
        private string ОКСМField;

        [System.Runtime.Serialization.OptionalField()]
        private string РегНомерField;
        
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
        public string АдрСтр {
            get {
                return this.АдрСтрField;
            }
            set {
                if ((object.ReferenceEquals(this.АдрСтрField, value) != true)) {
                    this.АдрСтрField = value;
                    this.RaisePropertyChanged("АдрСтр");
                }
            }
        }
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРегОрг {
            get {
                return this.НаимРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимРегОргField, value) != true)) {
                    this.НаимРегОргField = value;
                    this.RaisePropertyChanged("НаимРегОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСтран {
            get {
                return this.НаимСтранField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСтранField, value) != true)) {
                    this.НаимСтранField = value;
                    this.RaisePropertyChanged("НаимСтран");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ОКСМ {
            get {
                return this.ОКСМField;
            }
            set {
                if ((object.ReferenceEquals(this.ОКСМField, value) != true)) {
                    this.ОКСМField = value;
                    this.RaisePropertyChanged("ОКСМ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомер {
            get {
                return this.РегНомерField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомерField, value) != true)) {
                    this.РегНомерField = value;
                    this.RaisePropertyChanged("РегНомер");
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
