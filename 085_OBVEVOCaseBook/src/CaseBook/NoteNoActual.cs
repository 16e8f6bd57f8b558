/*
 * Carries a GRN string and an EGRULDate as a data contract under the Model namespace.
 * PropertyChanged is raised whenever either setter stores a different value, and ExtensionData
 * keeps any members the serializer did not map, so they survive a round trip.
 */
namespace OBVEVO.CaseBook.CaseBook {
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="NoteNoActual", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [global::System.SerializableAttribute()]
    public class NoteNoActual : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// NonSerialized means only the data contract path keeps unknown members. The
        /// [Serializable] formatter path discards them.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// An absent date leaves DateTime.MinValue, because the field cannot hold null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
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
        public System.DateTime EGRULDate {
            get {
                return this.eGRULDateField;
            }
            set {
                // The comparison uses ticks only, so changing just the Kind of an equal date is
                // ignored. For example, assigning a UTC and then a local DateTime with the same
                // ticks keeps the first one.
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
                // Identity comparison: a new string with identical text still counts as a change
                // and notifies listeners.
                if ((object.ReferenceEquals(this.gRNField, value) != true)) {
                    this.gRNField = value;
                    this.RaisePropertyChanged("GRN");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <summary>
        /// Invoked by both setters after the field is updated, so handlers read the new value
        /// through the property getter.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
