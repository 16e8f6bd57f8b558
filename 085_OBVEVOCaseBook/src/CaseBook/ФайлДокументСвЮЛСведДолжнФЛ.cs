namespace OBVEVO.CaseBook.CaseBook
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСведДолжнФЛ", Namespace="")]
    public class ФайлДокументСвЮЛСведДолжнФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип гРНДатаПервField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвФЛЕГРЮЛТип свФЛField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвДолжн свДолжнField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private СвНомТелТип свНомТелField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСведДолжнФЛСвДискв[] свДисквField;
        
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
        public СвФЛЕГРЮЛТип СвФЛ {
            get {
                return this.свФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.свФЛField, value) != true)) {
                    this.свФЛField = value;
                    this.RaisePropertyChanged("СвФЛ");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public ФайлДокументСвЮЛСведДолжнФЛСвДолжн СвДолжн {
            get {
                return this.свДолжнField;
            }
            set {
                if ((object.ReferenceEquals(this.свДолжнField, value) != true)) {
                    this.свДолжнField = value;
                    this.RaisePropertyChanged("СвДолжн");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public ФайлДокументСвЮЛСведДолжнФЛСвДискв[] СвДискв {
            get {
                return this.свДисквField;
            }
            set {
                if ((object.ReferenceEquals(this.свДисквField, value) != true)) {
                    this.свДисквField = value;
                    this.RaisePropertyChanged("СвДискв");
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
