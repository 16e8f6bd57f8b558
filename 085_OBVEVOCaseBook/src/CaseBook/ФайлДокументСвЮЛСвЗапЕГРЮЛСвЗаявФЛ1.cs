#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛВидЗаяв1 ВидЗаявField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвУпрОрг1 СвУпрОргField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛ1 СвФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвЮЛ1 СвЮЛField;
        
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
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛВидЗаяв1 ВидЗаяв {
            get {
                return this.ВидЗаявField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидЗаявField, value) != true)) {
                    this.ВидЗаявField = value;
                    this.RaisePropertyChanged("ВидЗаяв");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвУпрОрг1 СвУпрОрг {
            get {
                return this.СвУпрОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвУпрОргField, value) != true)) {
                    this.СвУпрОргField = value;
                    this.RaisePropertyChanged("СвУпрОрг");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛ1 СвФЛ {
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
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвЮЛ1 СвЮЛ {
            get {
                return this.СвЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвЮЛField, value) != true)) {
                    this.СвЮЛField = value;
                    this.RaisePropertyChanged("СвЮЛ");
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
