namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RosULFounder", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounders" +
        "")]
    public class RosULFounder : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CapitalPart capitalPartField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string founderNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string iNNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string oGRNField;
        
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedEvent;
        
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
        public OBVEVO.CaseBook.CaseBook.CapitalPart CapitalPart {
            get {
                return this.capitalPartField;
            }
            set {
                if ((object.ReferenceEquals(this.capitalPartField, value) != true)) {
                    this.capitalPartField = value;
                    this.RaisePropertyChanged("CapitalPart");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime EGRULDate {
            get {
                return this.eGRULDateField;
            }
            set {
                if ((this.eGRULDateField.Equals(value) != true)) {
                    this.eGRULDateField = value;
                    this.RaisePropertyChanged("EGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FounderName {
            get {
                return this.founderNameField;
            }
            set {
                if ((object.ReferenceEquals(this.founderNameField, value) != true)) {
                    this.founderNameField = value;
                    this.RaisePropertyChanged("FounderName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string GRN {
            get {
                return this.gRNField;
            }
            set {
                if ((object.ReferenceEquals(this.gRNField, value) != true)) {
                    this.gRNField = value;
                    this.RaisePropertyChanged("GRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string INN {
            get {
                return this.iNNField;
            }
            set {
                if ((object.ReferenceEquals(this.iNNField, value) != true)) {
                    this.iNNField = value;
                    this.RaisePropertyChanged("INN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string OGRN {
            get {
                return this.oGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.oGRNField, value) != true)) {
                    this.oGRNField = value;
                    this.RaisePropertyChanged("OGRN");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChangedEventHandler = this.PropertyChangedEvent;
                System.ComponentModel.PropertyChangedEventHandler propertyChangedEventHandler2;
                do {
                    propertyChangedEventHandler2 = propertyChangedEventHandler;
                    System.ComponentModel.PropertyChangedEventHandler propertyChangedEventHandler3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChangedEventHandler2, value)));
                    propertyChangedEventHandler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, propertyChangedEventHandler3, propertyChangedEventHandler2);
                }
                while ((object.ReferenceEquals(propertyChangedEventHandler, propertyChangedEventHandler2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChangedEventHandler = this.PropertyChangedEvent;
                System.ComponentModel.PropertyChangedEventHandler propertyChangedEventHandler2;
                do {
                    propertyChangedEventHandler2 = propertyChangedEventHandler;
                    System.ComponentModel.PropertyChangedEventHandler propertyChangedEventHandler3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChangedEventHandler2, value)));
                    propertyChangedEventHandler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedEvent, propertyChangedEventHandler3, propertyChangedEventHandler2);
                }
                while ((object.ReferenceEquals(propertyChangedEventHandler, propertyChangedEventHandler2) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedEvent;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
