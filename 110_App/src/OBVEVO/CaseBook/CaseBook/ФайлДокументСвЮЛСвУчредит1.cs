namespace OBVEVO.CaseBook.CaseBook {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвУчредит", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public class ФайлДокументСвЮЛСвУчредит1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрПИФ1[] УчрПИФField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрРФСубМО1[] УчрРФСубМОField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрФЛ1[] УчрФЛField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрЮЛИн1[] УчрЮЛИнField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвУчредитУчрЮЛРос1[] УчрЮЛРосField;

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
        public ФайлДокументСвЮЛСвУчредитУчрПИФ1[] УчрПИФ {
            get {
                return this.УчрПИФField;
            }
            set {
                if ((object.ReferenceEquals(this.УчрПИФField, value) != true)) {
                    this.УчрПИФField = value;
                    this.RaisePropertyChanged("УчрПИФ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрРФСубМО1[] УчрРФСубМО {
            get {
                return this.УчрРФСубМОField;
            }
            set {
                if ((object.ReferenceEquals(this.УчрРФСубМОField, value) != true)) {
                    this.УчрРФСубМОField = value;
                    this.RaisePropertyChanged("УчрРФСубМО");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрФЛ1[] УчрФЛ {
            get {
                return this.УчрФЛField;
            }
            set {
                if ((object.ReferenceEquals(this.УчрФЛField, value) != true)) {
                    this.УчрФЛField = value;
                    this.RaisePropertyChanged("УчрФЛ");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрЮЛИн1[] УчрЮЛИн {
            get {
                return this.УчрЮЛИнField;
            }
            set {
                if ((object.ReferenceEquals(this.УчрЮЛИнField, value) != true)) {
                    this.УчрЮЛИнField = value;
                    this.RaisePropertyChanged("УчрЮЛИн");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвУчредитУчрЮЛРос1[] УчрЮЛРос {
            get {
                return this.УчрЮЛРосField;
            }
            set {
                if ((object.ReferenceEquals(this.УчрЮЛРосField, value) != true)) {
                    this.УчрЮЛРосField = value;
                    this.RaisePropertyChanged("УчрЮЛРос");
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
