/*
 * Describes an entry by PIFName and GRN, an EGRULDate, and references to a CapitalPart and a
 * ManagingCompany, exchanged as a data contract under the ULFounders namespace. Each setter stores
 * a new value only when it differs from the current one, then raises PropertyChanged through
 * RaisePropertyChanged. Nested objects are held by reference, so edits inside them raise no event
 * on this class. ExtensionData keeps unmapped members for round trips.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// ПИФ
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="PIFFounder", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounder" +
        "s")]
    [global::System.SerializableAttribute()]
    public class PIFFounder : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Skipped by the [Serializable] formatter path; only the data contract serializer
        /// preserves extension data.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private CapitalPart capitalPartField;
        
        /// <summary>
        /// The field stays at DateTime.MinValue when no date is supplied.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
        /// <summary>
        /// OptionalField lets a [Serializable] stream without this field load with the reference
        /// left null. Code reading ManagingCompany must allow for null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ManagingCompany managingCompanyField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string pIFNameField;
        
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
                // Reference identity decides the change. Assigning the same CapitalPart again
                // after mutating it raises nothing.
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
                // Because DateTime.Equals ignores Kind, a date that differs only in Kind is
                // treated as unchanged and is not stored.
                if ((this.eGRULDateField.Equals(value) != true)) {
                    this.eGRULDateField = value;
                    this.RaisePropertyChanged("EGRULDate");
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
        public ManagingCompany ManagingCompany {
            get {
                return this.managingCompanyField;
            }
            set {
                // The ManagingCompany reference itself is stored, not a copy, so mutations made
                // elsewhere are visible here but do not raise this event.
                if ((object.ReferenceEquals(this.managingCompanyField, value) != true)) {
                    this.managingCompanyField = value;
                    this.RaisePropertyChanged("ManagingCompany");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string PIFName {
            get {
                return this.pIFNameField;
            }
            set {
                if ((object.ReferenceEquals(this.pIFNameField, value) != true)) {
                    this.pIFNameField = value;
                    // The name string must match the property name, or listeners bound to PIFName
                    // never refresh.
                    this.RaisePropertyChanged("PIFName");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            // Reading the event into a local first avoids invoking a delegate that became null
            // after the check.
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
