using System;

namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвЗапЕГРЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ВидЗапТип1 ВидЗапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ГРНField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ИдГРНДатаТип1 ГРНДатаИспрПредField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ИдГРНДатаТип1 ГРНДатаНедПредField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> ДатаЗапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ИдЗапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ1[] СвЗаявФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвРегОргТип1 СвРегОргField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид1[] СвСвидField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап1 СвСтатусЗапField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок1[] СведПредДокField;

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
        public ВидЗапТип1 ВидЗап {
            get {
                return this.ВидЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ВидЗапField, value) != true)) {
                    this.ВидЗапField = value;
                    this.RaisePropertyChanged("ВидЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ГРН {
            get {
                return this.ГРНField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНField, value) != true)) {
                    this.ГРНField = value;
                    this.RaisePropertyChanged("ГРН");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ИдГРНДатаТип1 ГРНДатаИспрПред {
            get {
                return this.ГРНДатаИспрПредField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаИспрПредField, value) != true)) {
                    this.ГРНДатаИспрПредField = value;
                    this.RaisePropertyChanged("ГРНДатаИспрПред");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ИдГРНДатаТип1 ГРНДатаНедПред {
            get {
                return this.ГРНДатаНедПредField;
            }
            set {
                if ((object.ReferenceEquals(this.ГРНДатаНедПредField, value) != true)) {
                    this.ГРНДатаНедПредField = value;
                    this.RaisePropertyChanged("ГРНДатаНедПред");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> ДатаЗап {
            get {
                return this.ДатаЗапField;
            }
            set {
                if ((this.ДатаЗапField.Equals(value) != true)) {
                    this.ДатаЗапField = value;
                    this.RaisePropertyChanged("ДатаЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ИдЗап {
            get {
                return this.ИдЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.ИдЗапField, value) != true)) {
                    this.ИдЗапField = value;
                    this.RaisePropertyChanged("ИдЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ1[] СвЗаявФЛ {
            get {
                return this.СвЗаявФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.СвЗаявФЛField, value) != true)) {
                    this.СвЗаявФЛField = value;
                    this.RaisePropertyChanged("СвЗаявФЛ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public СвРегОргТип1 СвРегОрг {
            get {
                return this.СвРегОргField;
            }
            set {
                if ((object.ReferenceEquals(this.СвРегОргField, value) != true)) {
                    this.СвРегОргField = value;
                    this.RaisePropertyChanged("СвРегОрг");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид1[] СвСвид {
            get {
                return this.СвСвидField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСвидField, value) != true)) {
                    this.СвСвидField = value;
                    this.RaisePropertyChanged("СвСвид");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап1 СвСтатусЗап {
            get {
                return this.СвСтатусЗапField;
            }
            set {
                if ((object.ReferenceEquals(this.СвСтатусЗапField, value) != true)) {
                    this.СвСтатусЗапField = value;
                    this.RaisePropertyChanged("СвСтатусЗап");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок1[] СведПредДок {
            get {
                return this.СведПредДокField;
            }
            set {
                if ((object.ReferenceEquals(this.СведПредДокField, value) != true)) {
                    this.СведПредДокField = value;
                    this.RaisePropertyChanged("СведПредДок");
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
