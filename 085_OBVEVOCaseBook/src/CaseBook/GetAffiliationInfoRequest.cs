/*
 * Holds the optional Inn, Name and Ogrn strings of a GetAffiliationInfo request as a serializable
 * data contract with an empty contract namespace. Setting any of them to a different reference
 * stores it and notifies PropertyChanged subscribers through RaisePropertyChanged. The add and
 * remove accessors keep the subscriber delegate consistent across threads without a lock.
 * ExtensionData carries members the contract does not know, so they survive a read-and-write round
 * trip.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Represents a GetAffiliationInfo operation request.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="GetAffiliationInfoRequest", Namespace="")]
    [global::System.SerializableAttribute()]
    public class GetAffiliationInfoRequest : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// During deserialization the data contract serializer stores unrecognised members here,
        /// and it writes them out again on serialization.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// All three strings default to null. The class enforces no required field, so it accepts a
        /// request with every value unset.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InnField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OgrnField;
        
        /// <summary>
        /// DebuggerBrowsable Never hides this backing delegate from debugger variable windows.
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
                if ((object.ReferenceEquals(this.InnField, value) != true)) {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Name.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Name {
            get {
                return this.NameField;
            }
            set {
                // Example: setting Name to a string on a new request raises PropertyChanged with
                // "Name". Setting that same string instance again raises nothing.
                if ((object.ReferenceEquals(this.NameField, value) != true)) {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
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

        /// <summary>
        /// Browsable(false) keeps ExtensionData out of designer property grids. Unlike the data
        /// members, its setter raises no change event.
        /// </summary>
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
                // Retry example: if another thread subscribes between the read above and
                // CompareExchange, the exchange fails and returns that thread's delegate. The next
                // pass combines this handler with it, so neither subscription is lost.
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
                // Uses the same compare-and-swap retry as add, here with Delegate.Remove, so a
                // stale list never overwrites a concurrent subscribe.
                global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler eventHandlerAfterChange;
                do {
                    eventHandlerAfterChange = eventHandler;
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
            global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
            // Handlers run synchronously on the setter's thread, in subscription order. An
            // exception from one stops later handlers and propagates out of the property setter.
            if ((eventHandler != null)) {
                eventHandler(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
