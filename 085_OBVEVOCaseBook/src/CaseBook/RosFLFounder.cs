/*
 * Describes a person entry through an FIO, INN and GRN, an EGRULDate, and references to
 * CapitalPart, RosFLFounderHeir, MainDocument, an FNSInAddress and an FNSAddress, as a data
 * contract under the ULFounders namespace. Every setter stores a value only when it differs from
 * the current one, then raises PropertyChanged through RaisePropertyChanged. The nested objects
 * are held by reference, so an edit inside InAddress raises only FNSInAddress's own event, not
 * this class's. ExtensionData keeps unmapped members across a data contract round trip.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Учредитель-физическое лицо РФ
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="RosFLFounder", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounder" +
        "s")]
    [global::System.SerializableAttribute()]
    public class RosFLFounder : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Extension data is kept only on the data contract path; the [Serializable] formatter
        /// skips this field.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private CapitalPart capitalPartField;
        
        /// <summary>
        /// The default DateTime.MinValue stands for an unset date, because the field is not
        /// nullable.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private FIO fLFIOField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private RosFLFounderHeir heirField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string iNNField;
        
        /// <summary>
        /// InAddress (an FNSInAddress holding Address, CountryName and OKCM) and RosAddress (an
        /// FNSAddress) are independent fields. This class does not require either one and does not
        /// stop both from being set.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private FNSInAddress inAddressField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private MainDocument mainDocumentField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private FNSAddress rosAddressField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public CapitalPart CapitalPart {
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime EGRULDate {
            get {
                return this.eGRULDateField;
            }
            set {
                // DateTime.Equals ignores Kind, so a value that differs only in Kind is dropped
                // without notification.
                if ((this.eGRULDateField.Equals(value) != true)) {
                    this.eGRULDateField = value;
                    this.RaisePropertyChanged("EGRULDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public FIO FLFIO {
            get {
                return this.fLFIOField;
            }
            set {
                // Only a different FIO reference triggers the update. Changing fields inside the
                // current FIO object leaves this class silent.
                if ((object.ReferenceEquals(this.fLFIOField, value) != true)) {
                    this.fLFIOField = value;
                    this.RaisePropertyChanged("FLFIO");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public RosFLFounderHeir Heir {
            get {
                return this.heirField;
            }
            set {
                // Same reference rule: assigning a new RosFLFounderHeir object notifies listeners,
                // and assigning null over null does not.
                if ((object.ReferenceEquals(this.heirField, value) != true)) {
                    this.heirField = value;
                    this.RaisePropertyChanged("Heir");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public FNSInAddress InAddress {
            get {
                return this.inAddressField;
            }
            set {
                // The FNSInAddress is stored by reference. A later change to, for example,
                // InAddress.Address raises PropertyChanged on that FNSInAddress, so listeners on
                // this object must subscribe to the nested instance too.
                if ((object.ReferenceEquals(this.inAddressField, value) != true)) {
                    this.inAddressField = value;
                    this.RaisePropertyChanged("InAddress");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public MainDocument MainDocument {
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
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public FNSAddress RosAddress {
            get {
                return this.rosAddressField;
            }
            set {
                // RosAddress holds an FNSAddress reference independent of InAddress. Setting one
                // leaves the other as it was.
                if ((object.ReferenceEquals(this.rosAddressField, value) != true)) {
                    this.rosAddressField = value;
                    this.RaisePropertyChanged("RosAddress");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            // The delegate is read once into a local so that a handler removed after the null
            // check cannot cause a null invocation.
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
