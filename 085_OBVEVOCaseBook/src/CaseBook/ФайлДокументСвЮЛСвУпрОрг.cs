namespace OBVEVO.CaseBook.CaseBook
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУпрОрг", Namespace="")]
    public class ФайлДокументСвЮЛСвУпрОрг : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаПервField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвЮЛЕГРЮЛТип наимИННЮЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегИнЮЛЕГРЮЛТип свРегИнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргСвПредЮЛ свПредЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private АдрРФЕГРЮЛТип свАдрРФField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип свНомТелField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУпрОргПредИнЮЛ предИнЮЛField;
        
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
        public ГРНДатаТип ГРНДатаПерв {
            get {
                return this.гРНДатаПервField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаПервField, value) != true)) {
                    this.гРНДатаПервField = value;
                    this.RaisePropertyChanged("ГРНДатаПерв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвЮЛЕГРЮЛТип НаимИННЮЛ {
            get {
                return this.наимИННЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.наимИННЮЛField, value) != true)) {
                    this.наимИННЮЛField = value;
                    this.RaisePropertyChanged("НаимИННЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРегИнЮЛЕГРЮЛТип СвРегИн {
            get {
                return this.свРегИнField;
            }
            set {
                if ((object.ReferenceEquals(this.свРегИнField, value) != true)) {
                    this.свРегИнField = value;
                    this.RaisePropertyChanged("СвРегИн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ФайлДокументСвЮЛСвУпрОргСвПредЮЛ СвПредЮЛ {
            get {
                return this.свПредЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свПредЮЛField, value) != true)) {
                    this.свПредЮЛField = value;
                    this.RaisePropertyChanged("СвПредЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public АдрРФЕГРЮЛТип СвАдрРФ {
            get {
                return this.свАдрРФField;
            }
            set {
                if ((object.ReferenceEquals(this.свАдрРФField, value) != true)) {
                    this.свАдрРФField = value;
                    this.RaisePropertyChanged("СвАдрРФ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public СвНомТелТип СвНомТел {
            get {
                return this.свНомТелField;
            }
            set {
                if ((object.ReferenceEquals(this.свНомТелField, value) != true)) {
                    this.свНомТелField = value;
                    this.RaisePropertyChanged("СвНомТел");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public ФайлДокументСвЮЛСвУпрОргПредИнЮЛ ПредИнЮЛ {
            get {
                return this.предИнЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.предИнЮЛField, value) != true)) {
                    this.предИнЮЛField = value;
                    this.RaisePropertyChanged("ПредИнЮЛ");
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
