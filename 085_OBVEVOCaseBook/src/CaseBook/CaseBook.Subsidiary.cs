/*
 * Defines serializable data-contract classes. Four of them each carry a pair of optional string
 * members. The other three hold strings and references to further contract types, and two of those
 * three reuse the pair classes. The data contract serializer reads and writes every class through
 * its public DataMember properties, and ExtensionData keeps any unrecognised incoming members so
 * they survive a read-then-write round trip. Each setter stores the new value and then calls the
 * class's own RaisePropertyChanged, which invokes the handlers that the lock-free add and remove
 * accessors keep in a private delegate field. A change inside a nested object notifies only that
 * object's subscribers; the containing record raises its own event only when the reference it
 * holds is replaced.
 */
namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// The serializer matches elements by the contract Name and Namespace given here, not by the
    /// CLR class name, which adds a trailing 1. Renaming the class leaves the wire form unchanged,
    /// while editing Name or Namespace stops it matching the other side. Serializable also opts the
    /// class into field-based runtime serialization, which works on the fields directly rather than
    /// on the DataMember properties.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ГородТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class ГородТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// The data contract serializer fills this with any elements the contract does not name and
        /// writes them back out on the next serialization. NonSerialized keeps it out of
        /// field-based runtime serialization.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// OptionalField lets field-based runtime deserialization accept a stream that lacks this
        /// field, leaving it null instead of failing. It has no effect on the data contract
        /// serializer, which goes through the DataMember property.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string нaимГоодField;
        
        /// <summary>
        /// Same optional-field rule as the field above; it stays null until a value arrives.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string типГоодField;
        
        /// <summary>
        /// Backing store for the PropertyChanged event, kept as a raw delegate so the explicit
        /// accessors can swap it atomically. Null means there are no subscribers, and
        /// DebuggerBrowsable hides the field from debugger variable windows.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        /// <summary>
        /// Browsable(false) hides this from designer property grids. Unlike the data members,
        /// assigning it raises no PropertyChanged.
        /// </summary>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Serialized under the property name, because DataMember sets no Name. Members without an
        /// Order are emitted in ordinal order of their names, so their order in the source does not
        /// matter. The setter tests reference identity: assigning the same string instance does
        /// nothing, but a string with the same characters built at runtime as a separate instance
        /// is still stored and raises the event.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимГород {
            get {
                return this.нaимГоодField;
            }
            set {
                if ((object.ReferenceEquals(this.нaимГоодField, value) != true)) {
                    // The field is assigned before notifying, so handlers that read the property
                    // back see the new value.
                    this.нaимГоодField = value;
                    // This string must match the property name exactly, because listeners use it
                    // to find which property changed. Renaming the property without updating the
                    // string leaves them watching a name that no longer exists.
                    this.RaisePropertyChanged("НаимГород");
                }
            }
        }
        
        /// <summary>
        /// Mirrors the property above, with the same serialization rule, the same identity test and
        /// the same store-then-notify order.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипГород {
            get {
                return this.типГоодField;
            }
            set {
                if ((object.ReferenceEquals(this.типГоодField, value) != true)) {
                    this.типГоодField = value;
                    this.RaisePropertyChanged("ТипГород");
                }
            }
        }
        
        /// <summary>
        /// Explicit accessors subscribe and unsubscribe without a lock, using a compare-and-swap
        /// retry loop over the delegate field.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                // Snapshot of the current invocation list. Delegates are immutable, so the Combine
                // below builds a new list and never alters this one.
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    // Records which list the new one is built from, so the swap can detect a
                    // concurrent change.
                    propertyChanged2 = propertyChanged;
                    // Combine appends the handler to the end of the list. Combining with a null
                    // snapshot yields just the handler, so the first subscriber needs no special
                    // case.
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    // Stores the new list only if the field still holds the snapshot, and returns
                    // whatever the field held. If two threads subscribe at once, one swap fails,
                    // gets the other thread's list back and loops to rebuild from it, so neither
                    // handler is lost.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            // Same retry loop as add, with Remove in place of Combine.
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    // Remove drops the last occurrence of the handler, so a handler added twice
                    // must be removed twice. Removing a handler that is absent leaves the list
                    // unchanged, and removing the only one yields null, which RaisePropertyChanged
                    // treats as no subscribers.
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    // Retried on conflict exactly as in add, so a concurrent subscribe is not
                    // overwritten by this removal.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        /// <summary>
        /// Protected so that derived classes can notify for their own members; every setter in this
        /// class calls it after storing a value.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            // Reads the field once into a local, so an unsubscribe on another thread between the
            // null check and the call cannot leave Invoke running on null.
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                // Handlers run synchronously on the setter's thread in subscription order. If one
                // throws, the exception reaches the setter's caller with the field already
                // changed, and any later handlers do not run.
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Same shape and contract rules as the first pair class; only the contract Name given here
    /// identifies it on the wire.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="НаселПунктТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class НаселПунктТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Keeps unknown incoming elements for round trips, and is excluded from field-based
        /// serialization as in the class above.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// Optional for field-based deserialization; null when absent.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string нАимНаселПунктField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string типНаселПунктField;
        
        /// <summary>
        /// Null until the first subscriber is added through the accessors below.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Traced on a fresh object: setting null does nothing, because the field already
        /// references null. Setting a non-null string then stores it and raises PropertyChanged
        /// with "НаимНаселПункт".
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимНаселПункт {
            get {
                return this.нАимНаселПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.нАимНаселПунктField, value) != true)) {
                    this.нАимНаселПунктField = value;
                    // Must stay identical to the property name for listeners to match it.
                    this.RaisePropertyChanged("НаимНаселПункт");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипНаселПункт {
            get {
                return this.типНаселПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.типНаселПунктField, value) != true)) {
                    this.типНаселПунктField = value;
                    this.RaisePropertyChanged("ТипНаселПункт");
                }
            }
        }
        
        /// <summary>
        /// Lock-free subscription: each attempt rebuilds the list from the latest snapshot until
        /// the compare-and-swap succeeds.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    // A failed swap returns the list another thread installed, and the loop
                    // retries against it.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            // Unsubscription uses the same retry loop; the last occurrence of the handler is the
            // one removed.
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        /// <summary>
        /// Called by both setters after the field is updated.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            // The null check runs on the local copy, so a concurrent removal of the last handler
            // cannot cause a null call.
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Third pair class, with the same structure; the contract Name here is what the serializer
    /// matches.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="РайонТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class РайонТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Holds members the contract does not define, so that re-serializing does not drop them.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// Optional under field-based deserialization; a stream without it leaves null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string нАимРайонField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string типРайонField;
        
        /// <summary>
        /// Delegate list behind PropertyChanged; swapped atomically by the accessors.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Written and read under its own name through this property, not through the field.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРайон {
            get {
                return this.нАимРайонField;
            }
            set {
                // Reference comparison: a distinct but equal string still counts as a change.
                if ((object.ReferenceEquals(this.нАимРайонField, value) != true)) {
                    this.нАимРайонField = value;
                    this.RaisePropertyChanged("НаимРайон");
                }
            }
        }
        
        /// <summary>
        /// Same rules as the property above.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипРайон {
            get {
                return this.типРайонField;
            }
            set {
                if ((object.ReferenceEquals(this.типРайонField, value) != true)) {
                    this.типРайонField = value;
                    this.RaisePropertyChanged("ТипРайон");
                }
            }
        }
        
        /// <summary>
        /// Subscription without locks; the retry loop guarantees that concurrent adds and removes
        /// all take effect.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    // Succeeds only if no other thread changed the list since the snapshot;
                    // otherwise the loop retries with the newer list.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    // Same conflict handling for removal.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        /// <summary>
        /// Notifies synchronously; an exception from a handler surfaces in the setter after the
        /// value has changed.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Fourth pair class; the contract Name and Namespace here must match the exchanged data for
    /// members to bind.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="РегионТип", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul" +
        "")]
    public class РегионТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Round-trip storage for unrecognised elements; not part of field-based serialization.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// Optional field; null when the incoming data omits it.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string нАимРегионField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string типРегионField;
        
        /// <summary>
        /// Null means no subscribers, and RaisePropertyChanged then does nothing.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// The setter skips both the store and the notification only when the same instance is
        /// assigned again.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string НаимРегион {
            get {
                return this.нАимРегионField;
            }
            set {
                if ((object.ReferenceEquals(this.нАимРегионField, value) != true)) {
                    this.нАимРегионField = value;
                    // The event argument carries this exact name, which must track the property
                    // name.
                    this.RaisePropertyChanged("НаимРегион");
                }
            }
        }
        
        /// <summary>
        /// Identical behaviour to the property above.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТипРегион {
            get {
                return this.типРегионField;
            }
            set {
                if ((object.ReferenceEquals(this.типРегионField, value) != true)) {
                    this.типРегионField = value;
                    this.RaisePropertyChanged("ТипРегион");
                }
            }
        }
        
        /// <summary>
        /// Compare-and-swap loop so that subscribers can be added from several threads without a
        /// lock.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            // Removal mirrors addition. Removing a handler that was never added leaves the list as
            // it was.
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        /// <summary>
        /// Reads the delegate once and invokes that copy.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// Record class that composes the pair classes with plain strings and other contract types.
    /// Each member is optional and stays null when the incoming data omits it.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "АдрРФЕГРЮЛТип", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul"
        + "")]
    public class АдрРФЕГРЮЛТип1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        /// <summary>
        /// Extension data for this record only; nested objects keep their own.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        /// <summary>
        /// Both this field and the next have the same type. They map to different members only by
        /// their property names.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИспрField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГородТип1 городField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string домField;

        /// <summary>
        /// String members here are stored as given, with no format checks or trimming anywhere in
        /// this class.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string индексField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кварт;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кодАдрКладр;

        /// <summary>
        /// Kept as a string member, separate from the object-typed member of a similar name further
        /// down; the two are set independently.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string кодРегионField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string корпусField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private НаселПунктТип1 населПунктField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private РайонТип1 районField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private РегионТип1 регионField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private УлицаТип1 улицаField;

        /// <summary>
        /// Subscribers here hear only about replacements of this record's own members.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        /// <summary>
        /// Stores the reference passed in, not a copy. The caller and this record share the object,
        /// so later edits to it are visible here without raising this record's event. Ordinal
        /// ordering puts this member before ГРНДатаИспр, because a name that is a prefix of another
        /// sorts first.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        /// <summary>
        /// Independent of ГРНДата above; setting one never changes or notifies for the other.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        /// <summary>
        /// Assigning a different ГородТип1 instance raises "Город" here. Changing НаимГород on the
        /// instance already held raises only that object's event, so listeners on this record do
        /// not see it.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГородТип1 Город {
            get {
                return this.городField;
            }
            set {
                if ((object.ReferenceEquals(this.городField, value) != true)) {
                    this.городField = value;
                    this.RaisePropertyChanged("Город");
                }
            }
        }

        /// <summary>
        /// Reference comparison: re-assigning the same instance does nothing.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Дом {
            get {
                return this.домField;
            }
            set {
                if ((object.ReferenceEquals(this.домField, value) != true)) {
                    this.домField = value;
                    this.RaisePropertyChanged("Дом");
                }
            }
        }

        /// <summary>
        /// Same store-then-notify pattern as the other string members.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Индекс {
            get {
                return this.индексField;
            }
            set {
                if ((object.ReferenceEquals(this.индексField, value) != true)) {
                    this.индексField = value;
                    this.RaisePropertyChanged("Индекс");
                }
            }
        }

        /// <summary>
        /// Backed by a field whose name lacks the Field suffix that the others have; the property
        /// and event name are still used on the wire and in notifications.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Кварт {
            get {
                return this.кварт;
            }
            set {
                if ((object.ReferenceEquals(this.кварт, value) != true)) {
                    this.кварт = value;
                    this.RaisePropertyChanged("Кварт");
                }
            }
        }

        /// <summary>
        /// Same rule as the member above; only the property name matters for serialization.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string КодАдрКладр {
            get {
                return this.кодАдрКладр;
            }
            set {
                if ((object.ReferenceEquals(this.кодАдрКладр, value) != true)) {
                    this.кодАдрКладр = value;
                    this.RaisePropertyChanged("КодАдрКладр");
                }
            }
        }

        /// <summary>
        /// Optional string member; null when absent from the input.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string КодРегион {
            get {
                return this.кодРегионField;
            }
            set {
                if ((object.ReferenceEquals(this.кодРегионField, value) != true)) {
                    this.кодРегионField = value;
                    this.RaisePropertyChanged("КодРегион");
                }
            }
        }

        /// <summary>
        /// Stored and notified like the other string members.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Корпус {
            get {
                return this.корпусField;
            }
            set {
                if ((object.ReferenceEquals(this.корпусField, value) != true)) {
                    this.корпусField = value;
                    this.RaisePropertyChanged("Корпус");
                }
            }
        }

        /// <summary>
        /// Holds the shared reference. Replacing it raises "НаселПункт", while edits inside the
        /// held object notify only that object's subscribers.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public НаселПунктТип1 НаселПункт {
            get {
                return this.населПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.населПунктField, value) != true)) {
                    this.населПунктField = value;
                    this.RaisePropertyChanged("НаселПункт");
                }
            }
        }

        /// <summary>
        /// Same nested-notification rule as Город.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public РайонТип1 Район {
            get {
                return this.районField;
            }
            set {
                if ((object.ReferenceEquals(this.районField, value) != true)) {
                    this.районField = value;
                    this.RaisePropertyChanged("Район");
                }
            }
        }

        /// <summary>
        /// Same nested-notification rule as Город.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public РегионТип1 Регион {
            get {
                return this.регионField;
            }
            set {
                if ((object.ReferenceEquals(this.регионField, value) != true)) {
                    this.регионField = value;
                    this.RaisePropertyChanged("Регион");
                }
            }
        }

        /// <summary>
        /// Reference to a further contract type; replacing it raises "Улица".
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public УлицаТип1 Улица {
            get {
                return this.улицаField;
            }
            set {
                if ((object.ReferenceEquals(this.улицаField, value) != true)) {
                    this.улицаField = value;
                    this.RaisePropertyChanged("Улица");
                }
            }
        }

        /// <summary>
        /// Same lock-free subscription scheme as the pair classes.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    // A lost race returns the newer list, which the loop rebuilds from.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        /// <summary>
        /// Every setter in this record routes through here after updating its field.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            // Works on the local copy, so a concurrent unsubscribe cannot produce a null call.
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// Record holding two ГРНДатаТип1 references, a marker member, a РешСудТип1 reference and a
    /// text member. The contract Name here is also the CLR class name.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul"
        + "")]
    public class ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Round-trip storage for elements this contract does not define.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИспрField;
        
        /// <summary>
        /// The one member in this document whose setter does not use a reference-identity test.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛПризнНедАдресЮЛ признНедАдресЮЛField;

        /// <summary>
        /// Optional reference; null when absent.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private РешСудТип1 решСудНедАдрField;
        
        /// <summary>
        /// Free-form text member, stored as given.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string текстНедАдресЮЛField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Shares the caller's object; edits made inside it do not raise this record's event.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }
        
        /// <summary>
        /// Set and notified independently of ГРНДата.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }
        
        /// <summary>
        /// The getter returns the stored value directly.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛПризнНедАдресЮЛ ПризнНедАдресЮЛ {
            get {
                return this.признНедАдресЮЛField;
            }
            set {
                // Tests with the field's own Equals rather than reference identity, so an
                // assignment raises the event only when that Equals reports a difference.
                if ((this.признНедАдресЮЛField.Equals(value) != true)) {
                    this.признНедАдресЮЛField = value;
                    this.RaisePropertyChanged("ПризнНедАдресЮЛ");
                }
            }
        }
        
        /// <summary>
        /// Replacing the reference raises "РешСудНедАдр"; changes inside the held object notify
        /// only that object's subscribers.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public РешСудТип1 РешСудНедАдр {
            get {
                return this.решСудНедАдрField;
            }
            set {
                if ((object.ReferenceEquals(this.решСудНедАдрField, value) != true)) {
                    this.решСудНедАдрField = value;
                    this.RaisePropertyChanged("РешСудНедАдр");
                }
            }
        }
        
        /// <summary>
        /// Reference comparison, so an equal but distinct string still raises the event.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстНедАдресЮЛ {
            get {
                return this.текстНедАдресЮЛField;
            }
            set {
                if ((object.ReferenceEquals(this.текстНедАдресЮЛField, value) != true)) {
                    this.текстНедАдресЮЛField = value;
                    this.RaisePropertyChanged("ТекстНедАдресЮЛ");
                }
            }
        }
        
        /// <summary>
        /// Lock-free subscribe and unsubscribe, as in the other classes.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    // Retries until the field still holds the snapshot at the moment of the swap.
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            // Removal uses the same compare-and-swap loop.
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        /// <summary>
        /// Synchronous notification; a handler that throws stops the remaining handlers.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// Record combining two ГРНДатаТип1 references, four pair-class references and a text member.
    /// It reuses the same pair classes as АдрРФЕГРЮЛТип1, so one instance can be held by both
    /// records at once.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСвАдресЮЛСвРешИзмМН", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul"
        + "")]
    public class ФайлДокументСвЮЛСвАдресЮЛСвРешИзмМН : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        /// <summary>
        /// Unknown elements kept for the next serialization of this record.
        /// </summary>
        [global::System.NonSerialized()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        /// <summary>
        /// Optional; null when the input omits it.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГРНДатаТип1 гРНДатаИспрField;

        /// <summary>
        /// Optional reference to a pair class; null when absent.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ГородТип1 городField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private НаселПунктТип1 населПунктField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private РайонТип1 районField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private РегионТип1 регионField;

        /// <summary>
        /// Text member; null when absent.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string текстРешИзмМНField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        /// <summary>
        /// Ordinal ordering writes this before ГРНДатаИспр and both before Город, since Р sorts
        /// ahead of о.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДата {
            get {
                return this.гРНДатаField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаField, value) != true)) {
                    this.гРНДатаField = value;
                    this.RaisePropertyChanged("ГРНДата");
                }
            }
        }

        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГРНДатаТип1 ГРНДатаИспр {
            get {
                return this.гРНДатаИспрField;
            }
            set {
                if ((object.ReferenceEquals(this.гРНДатаИспрField, value) != true)) {
                    this.гРНДатаИспрField = value;
                    this.RaisePropertyChanged("ГРНДатаИспр");
                }
            }
        }

        /// <summary>
        /// If the same ГородТип1 instance is also held elsewhere, editing it notifies only its own
        /// subscribers, and neither containing record raises an event.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public ГородТип1 Город {
            get {
                return this.городField;
            }
            set {
                if ((object.ReferenceEquals(this.городField, value) != true)) {
                    this.городField = value;
                    this.RaisePropertyChanged("Город");
                }
            }
        }

        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public НаселПунктТип1 НаселПункт {
            get {
                return this.населПунктField;
            }
            set {
                if ((object.ReferenceEquals(this.населПунктField, value) != true)) {
                    this.населПунктField = value;
                    this.RaisePropertyChanged("НаселПункт");
                }
            }
        }

        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public РайонТип1 Район {
            get {
                return this.районField;
            }
            set {
                if ((object.ReferenceEquals(this.районField, value) != true)) {
                    this.районField = value;
                    this.RaisePropertyChanged("Район");
                }
            }
        }

        /// <summary>
        /// Same reference semantics as the other nested members.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public РегионТип1 Регион {
            get {
                return this.регионField;
            }
            set {
                if ((object.ReferenceEquals(this.регионField, value) != true)) {
                    this.регионField = value;
                    this.RaisePropertyChanged("Регион");
                }
            }
        }

        /// <summary>
        /// Identity test on the string reference, then store, then notify.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ТекстРешИзмМН {
            get {
                return this.текстРешИзмМНField;
            }
            set {
                if ((object.ReferenceEquals(this.текстРешИзмМНField, value) != true)) {
                    this.текстРешИзмМНField = value;
                    this.RaisePropertyChanged("ТекстРешИзмМН");
                }
            }
        }

        /// <summary>
        /// Same lock-free accessor pattern as above.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Combine(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
            // A handler added twice needs two removals, because each removal drops only its last
            // occurrence.
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler value2 = (System.ComponentModel.PropertyChangedEventHandler)System.Delegate.Remove(propertyChanged2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, value2, propertyChanged2);
                }
                while ((object)propertyChanged != (object)propertyChanged2);
            }
        }

        /// <summary>
        /// Invoked by each setter of this record after its field is updated.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((object.ReferenceEquals(propertyChanged, null) != true)) {
                // Handlers receive this record as the sender, together with the property name
                // passed by the setter.
                propertyChanged.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
