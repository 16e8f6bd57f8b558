/*
 * Holds one entry's region and founder strings (FounderName, FounderTypeCode, RegionCode,
 * RegionName, GRN), an EGRULDate, and references to CapitalPart, RealizeSubjectFL and
 * RealizeSubjectUL, as a data contract under the ULFounders namespace. Each setter compares the
 * new value with the stored one and, only on a difference, stores it and raises PropertyChanged
 * through RaisePropertyChanged. Nested objects are kept by reference, so changes inside them raise
 * no event here. ExtensionData keeps unmapped members across a data contract round trip.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Учредитель-регион
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="RegionFounder", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounder" +
        "s")]
    [global::System.SerializableAttribute()]
    public class RegionFounder : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// NonSerialized keeps extension data out of [Serializable] formatter output.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private CapitalPart capitalPartField;
        
        /// <summary>
        /// An unset date reads as DateTime.MinValue, since the field cannot be null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string founderNameField;
        
        /// <summary>
        /// FounderTypeCode and RegionCode are plain strings. No format or length is checked
        /// anywhere in this class.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string founderTypeCodeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
        /// <summary>
        /// RealizeSubjectFL and RealizeSubjectUL are independent fields. Nothing here stops both
        /// from being set, or both from being null, so readers must handle every combination.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private RealizeSubjectFL realizeSubjectFLField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private RealizeSubjectUL realizeSubjectULField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string regionCodeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string regionNameField;
        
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
                // Identity comparison: a different CapitalPart object counts as a change even when
                // its contents match.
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
                // DateTime.Equals compares ticks and ignores Kind. Assigning the same moment with
                // another Kind keeps the old value and raises no event.
                if ((this.eGRULDateField.Equals(value) != true)) {
                    this.eGRULDateField = value;
                    this.RaisePropertyChanged("EGRULDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string FounderName {
            get {
                return this.founderNameField;
            }
            set {
                // For strings, reference identity decides. Assigning a newly built string with the
                // same text as the current name still notifies listeners.
                if ((object.ReferenceEquals(this.founderNameField, value) != true)) {
                    this.founderNameField = value;
                    this.RaisePropertyChanged("FounderName");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string FounderTypeCode {
            get {
                return this.founderTypeCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.founderTypeCodeField, value) != true)) {
                    this.founderTypeCodeField = value;
                    this.RaisePropertyChanged("FounderTypeCode");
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
        public RealizeSubjectFL RealizeSubjectFL {
            get {
                return this.realizeSubjectFLField;
            }
            set {
                // Storing the reference means later edits to the RealizeSubjectFL object are
                // shared with any other holder, and no notification comes from this class.
                if ((object.ReferenceEquals(this.realizeSubjectFLField, value) != true)) {
                    this.realizeSubjectFLField = value;
                    this.RaisePropertyChanged("RealizeSubjectFL");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public RealizeSubjectUL RealizeSubjectUL {
            get {
                return this.realizeSubjectULField;
            }
            set {
                // Handled the same way as RealizeSubjectFL; setting one of them does not clear the
                // other.
                if ((object.ReferenceEquals(this.realizeSubjectULField, value) != true)) {
                    this.realizeSubjectULField = value;
                    this.RaisePropertyChanged("RealizeSubjectUL");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string RegionCode {
            get {
                return this.regionCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.regionCodeField, value) != true)) {
                    this.regionCodeField = value;
                    // Listeners match on the exact literal, so it has to change together with the
                    // property name.
                    this.RaisePropertyChanged("RegionCode");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string RegionName {
            get {
                return this.regionNameField;
            }
            set {
                if ((object.ReferenceEquals(this.regionNameField, value) != true)) {
                    this.regionNameField = value;
                    this.RaisePropertyChanged("RegionName");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            // A local copy of the handler keeps the invocation on the delegate that was checked
            // for null.
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
