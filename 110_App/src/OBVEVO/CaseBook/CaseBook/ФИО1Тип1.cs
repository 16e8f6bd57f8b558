namespace OBVEVO.CaseBook.CaseBook
{


    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ФИО1Тип", Namespace="")]
    public class ФИО1Тип1 : System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string имяField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string отчествоField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string фамилияField;
        
        [System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Имя {
            get {
                return this.имяField;
            }
            set {
                if ((object.ReferenceEquals(this.имяField, value) != true)) {
                    this.имяField = value;
                    this.RaisePropertyChanged("Имя");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Отчество {
            get {
                return this.отчествоField;
            }
            set {
                if ((object.ReferenceEquals(this.отчествоField, value) != true)) {
                    this.отчествоField = value;
                    this.RaisePropertyChanged("Отчество");
                }
            }
        }
        
        /// <remarks/>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Фамилия {
            get {
                return this.фамилияField;
            }
            set {
                if ((object.ReferenceEquals(this.фамилияField, value) != true)) {
                    this.фамилияField = value;
                    this.RaisePropertyChanged("Фамилия");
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
