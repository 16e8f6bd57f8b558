/*
 * Holds two optional strings, Inn and Ogrn, as a data contract that DataContractSerializer can
 * write and read, and notifies listeners when either changes. Each setter compares the new value
 * with the stored one. On a change it stores the value and calls RaisePropertyChanged, which
 * invokes the handlers that the PropertyChanged accessors have attached to the shared delegate
 * field. Unknown elements met while reading are kept in ExtensionData, so writing the object back
 * does not drop them.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Represents a GetAccessibleAccountingInfoYears operation request.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="AccessibleAccountingInfoYearsRequest", Namespace="")]
    [global::System.SerializableAttribute()]
    public class AccessibleAccountingInfoYearsRequest : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// NonSerialized keeps this field out of binary serialization under SerializableAttribute.
        /// The data contract serializer reaches it only through the ExtensionData property.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// OptionalField lets binary deserialization of a stream that lacks this field succeed,
        /// leaving the field null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InnField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OgrnField;
        
        /// <summary>
        /// A single multicast delegate holds every subscriber. It is null while nobody is
        /// subscribed, and only the event accessors below replace it.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        /// <summary>
        /// Gets or sets the Inn.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Inn {
            get {
                return this.InnField;
            }
            set {
                // The test is reference identity. Assigning the same instance twice raises
                // nothing, but a distinct string with equal text, or null after a value, counts as
                // a change and raises the event.
                if ((object.ReferenceEquals(this.InnField, value) != true)) {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Ogrn.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Ogrn {
            get {
                return this.OgrnField;
            }
            set {
                if ((object.ReferenceEquals(this.OgrnField, value) != true)) {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }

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
        /// Occurs when a property value changes.
        /// </summary>
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                // Subscribing takes no lock. The loop takes a snapshot, builds the combined
                // delegate from it, and publishes it only if the field still holds the snapshot.
                // CompareExchange returns the field's current value, so a mismatch means another
                // thread changed it, and the loop retries from that value.
                global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler eventHandlerAfterChange;
                do {
                    eventHandlerAfterChange = eventHandler;
                    global::System.ComponentModel.PropertyChangedEventHandler newEventHandler = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Combine(eventHandlerAfterChange, value)));
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, newEventHandler, eventHandlerAfterChange);
                }
                while ((eventHandler != eventHandlerAfterChange));
            }
            remove {
                global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler eventHandlerAfterChange;
                do {
                    eventHandlerAfterChange = eventHandler;
                    // Delegate.Remove drops the last matching entry. If the handler is absent the
                    // list comes back unchanged, and removing the only handler yields null.
                    global::System.ComponentModel.PropertyChangedEventHandler newEventHandler = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(eventHandlerAfterChange, value)));
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, newEventHandler, eventHandlerAfterChange);
                }
                while ((eventHandler != eventHandlerAfterChange));
            }
        }
        
        /// <summary>
        /// Raises the PropertyChanged event.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            // The field is read once into a local, so a concurrent unsubscribe that nulls the
            // field cannot slip in between the null check and the call.
            global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
            if ((eventHandler != null)) {
                eventHandler(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
