#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    [System.SerializableAttribute()]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдрМЖИн АдрМЖИнField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдресМЖРФ АдресМЖРФField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРожд СвРождField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН1 СвФИОИННField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛУдЛичнФЛ УдЛичнФЛField;
        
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
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдрМЖИн АдрМЖИн {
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
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдресМЖРФ АдресМЖРФ {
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
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРожд СвРожд {
            get {
                return this.СвРождField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРождField, value) != true)) {
                    this.СвРождField = value;
                    this.RaisePropertyChanged("СвРожд");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН1 СвФИОИНН {
            get {
                return this.СвФИОИННField;
            }
            set {
                if ((object.ReferenceEquals(this.СвФИОИННField, value) != true)) {
                    this.СвФИОИННField = value;
                    this.RaisePropertyChanged("СвФИОИНН");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛУдЛичнФЛ УдЛичнФЛ {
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
