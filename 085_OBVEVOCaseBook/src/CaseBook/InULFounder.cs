/*
 * Carries one entry's FounderName, GRN and INN strings, an EGRULDate, and references to a
 * CapitalPart and an InRegistrationInfo as a data contract under the ULFounders namespace. Every
 * setter compares the new value with the stored one and, on a difference, stores it and raises
 * PropertyChanged through RaisePropertyChanged. Nested objects are held by reference, so edits
 * made inside CapitalPart or RegistrationInfo raise no event here. ExtensionData preserves
 * unmapped members across a data contract read and write.
 */
namespace OBVEVO.CaseBook.CaseBook {
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="InULFounder", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounder" +
        "s")]
    [global::System.SerializableAttribute()]
    public class InULFounder : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Excluded from [Serializable] formatter output; only the data contract serializer fills
        /// and writes it.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private CapitalPart capitalPartField;
        
        /// <summary>
        /// DateTime is a value type, so an unset or missing date stays DateTime.MinValue rather
        /// than null. Callers cannot tell "absent" from that minimum date.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string founderNameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string iNNField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private InRegistrationInfo registrationInfoField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// During data contract deserialization, values come in through these setters, so each
        /// member that is read passes through the change check.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public CapitalPart CapitalPart {
            get {
                return this.capitalPartField;
            }
            set {
                // Only a different object reference counts as a change. Replacing the CapitalPart
                // with an equal-looking new instance still raises the event.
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
                // DateTime.Equals compares ticks only. A value that differs only in Kind is
                // treated as equal and is not stored. Likewise, setting DateTime.MinValue on a
                // fresh instance raises nothing.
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
                if ((object.ReferenceEquals(this.founderNameField, value) != true)) {
                    this.founderNameField = value;
                    this.RaisePropertyChanged("FounderName");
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
        public InRegistrationInfo RegistrationInfo {
            get {
                return this.registrationInfoField;
            }
            set {
                // The reference is stored, not a copy, so later changes made through another
                // holder of the same InRegistrationInfo show up here without any notification.
                if ((object.ReferenceEquals(this.registrationInfoField, value) != true)) {
                    this.registrationInfoField = value;
                    this.RaisePropertyChanged("RegistrationInfo");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            // The local copy keeps the null check and the invocation on the same delegate, even if
            // subscribers change in between.
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
