#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаДокField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НаимДокField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомДокField;
        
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
        public System.Nullable<System.DateTime> ДатаДок {
            get {
                return this.ДатаДокField;
            }
            set {
                if ((this.ДатаДокField.Equals(value) != true)) {
                    this.ДатаДокField = value;
                    this.RaisePropertyChanged("ДатаДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимДок {
            get {
                return this.НаимДокField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимДокField, value) != true)) {
                    this.НаимДокField = value;
                    this.RaisePropertyChanged("НаимДок");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомДок {
            get {
                return this.НомДокField;
            }
            set {
                if ((object.ReferenceEquals(this.НомДокField, value) != true)) {
                    this.НомДокField = value;
                    this.RaisePropertyChanged("НомДок");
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
