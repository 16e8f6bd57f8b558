#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ИдГРНДатаТип1[] ГРНДатаИспрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ИдГРНДатаТип1 ГРНДатаНедField;
        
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
        public ИдГРНДатаТип1[] ГРНДатаИспр {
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
        public ИдГРНДатаТип1 ГРНДатаНед {
            get {
                return this.ГРНДатаНедField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаНедField, value) != true)) {
                    this.ГРНДатаНедField = value;
                    this.RaisePropertyChanged("ГРНДатаНед");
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
