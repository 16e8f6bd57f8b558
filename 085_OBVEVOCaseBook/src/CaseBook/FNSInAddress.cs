/*
 * Holds three optional strings, Address, CountryName and OKCM, as a data contract that the data
 * contract serializer reads and writes under the Model namespace. Each setter stores a value only
 * when it is a different reference and then calls RaisePropertyChanged with the property's name,
 * so listeners see only real assignments. ExtensionData keeps members the serializer could not
 * map, so reading and rewriting an instance does not drop them. RosFLFounder holds an instance of
 * this type through its InAddress property.
 */
namespace OBVEVO.CaseBook.CaseBook {
    
    
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="FNSInAddress", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [global::System.SerializableAttribute()]
    public class FNSInAddress : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Because of NonSerialized, the [Serializable] formatter path skips extension data. Only
        /// the data contract path carries unknown members through a round trip.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// OptionalField lets a [Serializable] stream that lacks this field deserialize without
        /// error, leaving the string null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CountryNameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OKCMField;
        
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
        public string Address {
            get {
                return this.AddressField;
            }
            set {
                // ReferenceEquals compares object identity. Two separate strings with the same
                // text therefore count as a change and raise the event, while assigning the same
                // instance, or null over null, does nothing.
                if ((object.ReferenceEquals(this.AddressField, value) != true)) {
                    this.AddressField = value;
                    // The literal must match the property name exactly, because listeners match on
                    // this string and a rename that misses it stops their updates.
                    this.RaisePropertyChanged("Address");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CountryName {
            get {
                return this.CountryNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CountryNameField, value) != true)) {
                    this.CountryNameField = value;
                    this.RaisePropertyChanged("CountryName");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string OKCM {
            get {
                return this.OKCMField;
            }
            set {
                if ((object.ReferenceEquals(this.OKCMField, value) != true)) {
                    this.OKCMField = value;
                    this.RaisePropertyChanged("OKCM");
                }
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            // Copying the delegate to a local first means that a handler removed between the null
            // check and the call cannot lead to invoking a null delegate.
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
