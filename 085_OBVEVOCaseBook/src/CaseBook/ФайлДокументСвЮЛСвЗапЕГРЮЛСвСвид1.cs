#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаСвидНедField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаВыдСвидField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомерField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string СерияField;
        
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
        public ГРНДатаТип1 ГРНДатаСвидНед {
            get {
                return this.ГРНДатаСвидНедField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаСвидНедField, value) != true)) {
                    this.ГРНДатаСвидНедField = value;
                    this.RaisePropertyChanged("ГРНДатаСвидНед");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаВыдСвид {
            get {
                return this.ДатаВыдСвидField;
            }
            set {
                if ((this.ДатаВыдСвидField.Equals(value) != true)) {
                    this.ДатаВыдСвидField = value;
                    this.RaisePropertyChanged("ДатаВыдСвид");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Номер {
            get {
                return this.НомерField;
            }
            set {
                if ((object.ReferenceEquals(this.НомерField, value) != true)) {
                    this.НомерField = value;
                    this.RaisePropertyChanged("Номер");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Серия {
            get {
                return this.СерияField;
            }
            set {
                if ((object.ReferenceEquals(this.СерияField, value) != true)) {
                    this.СерияField = value;
                    this.RaisePropertyChanged("Серия");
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
#pragma warning restore 1591
