namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    
    
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RealizeSubjectFL", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounders" +
        "")]
    public class RealizeSubjectFL : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FIO fLFIOField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string iNNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FNSInAddress inAddressField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.MainDocument mainDocumentField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FNSAddress rFAddressField;
        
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
        public OBVEVO.CaseBook.CaseBook.FIO FLFIO {
            get {
                return this.fLFIOField;
            }
            set {
                if ((object.ReferenceEquals(this.fLFIOField, value) != true)) {
                    this.fLFIOField = value;
                    this.RaisePropertyChanged("FLFIO");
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
        public OBVEVO.CaseBook.CaseBook.FNSInAddress InAddress {
            get {
                return this.inAddressField;
            }
            set {
                if ((object.ReferenceEquals(this.inAddressField, value) != true)) {
                    this.inAddressField = value;
                    this.RaisePropertyChanged("InAddress");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.MainDocument MainDocument {
            get {
                return this.mainDocumentField;
            }
            set {
                if ((object.ReferenceEquals(this.mainDocumentField, value) != true)) {
                    this.mainDocumentField = value;
                    this.RaisePropertyChanged("MainDocument");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.FNSAddress RFAddress {
            get {
                return this.rFAddressField;
            }
            set {
                if ((object.ReferenceEquals(this.rFAddressField, value) != true)) {
                    this.rFAddressField = value;
                    this.RaisePropertyChanged("RFAddress");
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
