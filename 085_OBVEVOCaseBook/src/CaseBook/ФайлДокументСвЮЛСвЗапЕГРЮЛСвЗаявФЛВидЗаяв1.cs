#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛВидЗаяв", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛВидЗаяв1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string КодСЗОЮЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимСЗОЮЛField;
        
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
        public string КодСЗОЮЛ {
            get {
                return this.КодСЗОЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.КодСЗОЮЛField, value) != true)) {
                    this.КодСЗОЮЛField = value;
                    this.RaisePropertyChanged("КодСЗОЮЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимСЗОЮЛ {
            get {
                return this.НаимСЗОЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимСЗОЮЛField, value) != true)) {
                    this.НаимСЗОЮЛField = value;
                    this.RaisePropertyChanged("НаимСЗОЮЛ");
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
