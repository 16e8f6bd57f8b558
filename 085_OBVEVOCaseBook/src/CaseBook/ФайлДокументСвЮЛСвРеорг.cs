namespace OBVEVO.CaseBook.CaseBook
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвРеорг", Namespace="")]
    public class ФайлДокументСвЮЛСвРеорг : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвСтатус свСтатусField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип[] гРНДатаИзмСостРеоргЮЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ[] свРеоргЮЛField;
        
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
        public ФайлДокументСвЮЛСвРеоргСвСтатус СвСтатус {
            get {
                return this.свСтатусField;
            }
            set {
                if ((object.ReferenceEquals(this.свСтатусField, value) != true)) {
                    this.свСтатусField = value;
                    this.RaisePropertyChanged("СвСтатус");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public ГРНДатаТип ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public ГРНДатаТип[] ГРНДатаИзмСостРеоргЮЛ {
            get {
                return this.гРНДатаИзмСостРеоргЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИзмСостРеоргЮЛField, value) != true)) {
                    this.гРНДатаИзмСостРеоргЮЛField = value;
                    this.RaisePropertyChanged("ГРНДатаИзмСостРеоргЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ[] СвРеоргЮЛ {
            get {
                return this.свРеоргЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свРеоргЮЛField, value) != true)) {
                    this.свРеоргЮЛField = value;
                    this.RaisePropertyChanged("СвРеоргЮЛ");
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
