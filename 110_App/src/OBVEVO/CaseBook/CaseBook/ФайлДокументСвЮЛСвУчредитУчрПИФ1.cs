namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// Класс, описывающий сведения об учредителе (участнике) юридического лица – паевом инвестиционном фонде
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредитУчрПИФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвУчредитУчрПИФ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ДоляУстКапЕГРЮЛТип1 ДоляУстКапField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ1 СвНаимПИФField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНедДанУчрТип[] СвНедДанУчрField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвОбремТип1[] СвОбремField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ1 СвУпрКомпПИФField;
        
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
        public ДоляУстКапЕГРЮЛТип1 ДоляУстКап {
            get {
                return this.ДоляУстКапField;
            }
            set {
                if ((object.ReferenceEquals(this.ДоляУстКапField, value) != true)) {
                    this.ДоляУстКапField = value;
                    this.RaisePropertyChanged("ДоляУстКап");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ1 СвНаимПИФ {
            get {
                return this.СвНаимПИФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНаимПИФField, value) != true)) {
                    this.СвНаимПИФField = value;
                    this.RaisePropertyChanged("СвНаимПИФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвНедДанУчрТип[] СвНедДанУчр {
            get {
                return this.СвНедДанУчрField;
            }
            set {
                if ((object.ReferenceEquals(this.СвНедДанУчрField, value) != true)) {
                    this.СвНедДанУчрField = value;
                    this.RaisePropertyChanged("СвНедДанУчр");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвОбремТип1[] СвОбрем {
            get {
                return this.СвОбремField;
            }
            set {
                if ((object.ReferenceEquals(this.СвОбремField, value) != true)) {
                    this.СвОбремField = value;
                    this.RaisePropertyChanged("СвОбрем");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ1 СвУпрКомпПИФ {
            get {
                return this.СвУпрКомпПИФField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУпрКомпПИФField, value) != true)) {
                    this.СвУпрКомпПИФField = value;
                    this.RaisePropertyChanged("СвУпрКомпПИФ");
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
