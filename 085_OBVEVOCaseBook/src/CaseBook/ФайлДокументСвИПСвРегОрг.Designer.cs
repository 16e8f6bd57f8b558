namespace OBVEVO.CaseBook.CaseBook
{
    using System.Runtime.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвРегОрг", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвРегОрг : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string АдрРОField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвРегПФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвРегПФ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомПФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвРегПФСвОргПФ СвОргПФField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвРегПФСвОргПФ СвОргПФ {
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
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвРегФСС", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвРегФСС : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРегField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string РегНомФССField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвРегФСССвОргФСС СвОргФССField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string РегНомФСС {
            get {
                return this.РегНомФССField;
            }
            set {
                if ((object.ReferenceEquals(this.РегНомФССField, value) != true)) {
                    this.РегНомФССField = value;
                    this.RaisePropertyChanged("РегНомФСС");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвРегФСССвОргФСС СвОргФСС {
            get {
                return this.СвОргФССField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОргФССField, value) != true)) {
                    this.СвОргФССField = value;
                    this.RaisePropertyChanged("СвОргФСС");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвРожд", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвРожд : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string МестоРождField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвРождПрДатаРожд ПрДатаРождField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаРожд {
            get {
                return this.ДатаРождField;
            }
            set {
                if ((this.ДатаРождField.Equals(value) != true)) {
                    this.ДатаРождField = value;
                    this.RaisePropertyChanged("ДатаРожд");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string МестоРожд {
            get {
                return this.МестоРождField;
            }
            set {
                if ((object.ReferenceEquals(this.МестоРождField, value) != true)) {
                    this.МестоРождField = value;
                    this.RaisePropertyChanged("МестоРожд");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвРождПрДатаРожд ПрДатаРожд {
            get {
                return this.ПрДатаРождField;
            }
            set {
                if ((this.ПрДатаРождField.Equals(value) != true)) {
                    this.ПрДатаРождField = value;
                    this.RaisePropertyChanged("ПрДатаРожд");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвСтатус", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвСтатус : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвСтатусСвСтатус СвСтатусField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвСтатусСвСтатус СвСтатус {
            get {
                return this.СвСтатусField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСтатусField, value) != true)) {
                    this.СвСтатусField = value;
                    this.RaisePropertyChanged("СвСтатус");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвУдЛичнФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвУдЛичнФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.УдЛичнТипР УдЛичнФЛField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.УдЛичнТипР УдЛичнФЛ {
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
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [DataContract(Name="ФайлДокументСвИПСвУчетНО", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public class ФайлДокументСвИПСвУчетНО : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаПостУчField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИННФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвУчетНОСвНО СвНОField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДата {
            get {
                return this.ГРНИПДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаField, value) != true)) {
                    this.ГРНИПДатаField = value;
                    this.RaisePropertyChanged("ГРНИПДата");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ГРНИПДатаТип ГРНИПДатаИспр {
            get {
                return this.ГРНИПДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНИПДатаИспрField, value) != true)) {
                    this.ГРНИПДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНИПДатаИспр");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаПостУч {
            get {
                return this.ДатаПостУчField;
            }
            set {
                if ((this.ДатаПостУчField.Equals(value) != true)) {
                    this.ДатаПостУчField = value;
                    this.RaisePropertyChanged("ДатаПостУч");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ИННФЛ {
            get {
                return this.ИННФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.ИННФЛField, value) != true)) {
                    this.ИННФЛField = value;
                    this.RaisePropertyChanged("ИННФЛ");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвИПСвУчетНОСвНО СвНО {
            get {
                return this.СвНОField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНОField, value) != true)) {
                    this.СвНОField = value;
                    this.RaisePropertyChanged("СвНО");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
