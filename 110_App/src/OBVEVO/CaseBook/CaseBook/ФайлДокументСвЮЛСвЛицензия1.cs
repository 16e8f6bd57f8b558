using System;

namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЛицензия", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвЛицензия1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 ГРНДатаИспрField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаНачЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаОкончЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ЛицОргВыдЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] МестоДейстЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] НаимЛицВидДеятField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string НомЛицField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЛицензияСвПриостЛиц1 СвПриостЛицField;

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
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.ГРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаField, value) != true)) {
                    this.ГРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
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
        public System.Nullable<System.DateTime> ДатаЛиц {
            get {
                return this.ДатаЛицField;
            }
            set {
                if ((this.ДатаЛицField.Equals(value) != true)) {
                    this.ДатаЛицField = value;
                    this.RaisePropertyChanged("ДатаЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаНачЛиц {
            get {
                return this.ДатаНачЛицField;
            }
            set {
                if ((this.ДатаНачЛицField.Equals(value) != true)) {
                    this.ДатаНачЛицField = value;
                    this.RaisePropertyChanged("ДатаНачЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаОкончЛиц {
            get {
                return this.ДатаОкончЛицField;
            }
            set {
                if ((this.ДатаОкончЛицField.Equals(value) != true)) {
                    this.ДатаОкончЛицField = value;
                    this.RaisePropertyChanged("ДатаОкончЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ЛицОргВыдЛиц {
            get {
                return this.ЛицОргВыдЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.ЛицОргВыдЛицField, value) != true)) {
                    this.ЛицОргВыдЛицField = value;
                    this.RaisePropertyChanged("ЛицОргВыдЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string[] МестоДейстЛиц {
            get {
                return this.МестоДейстЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.МестоДейстЛицField, value) != true)) {
                    this.МестоДейстЛицField = value;
                    this.RaisePropertyChanged("МестоДейстЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string[] НаимЛицВидДеят {
            get {
                return this.НаимЛицВидДеятField;
            }
            set {
                if ((object.ReferenceEquals(this.НаимЛицВидДеятField, value) != true)) {
                    this.НаимЛицВидДеятField = value;
                    this.RaisePropertyChanged("НаимЛицВидДеят");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string НомЛиц {
            get {
                return this.НомЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.НомЛицField, value) != true)) {
                    this.НомЛицField = value;
                    this.RaisePropertyChanged("НомЛиц");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЛицензияСвПриостЛиц1 СвПриостЛиц {
            get {
                return this.СвПриостЛицField;
            }
            set {
                if ((object.ReferenceEquals(this.СвПриостЛицField, value) != true)) {
                    this.СвПриостЛицField = value;
                    this.RaisePropertyChanged("СвПриостЛиц");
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
