/*
 * Describes one organization as a flat record. Identifiers, names and contacts are strings;
 * alongside them are a double Capital, a long RegionCode, a RegistrationDate and an IsBranch flag.
 * It is the base contract for AffiliationInfo and AffiliationItem: the KnownType attributes let
 * the data contract serializer read those subtypes wherever this type is declared, such as
 * PagedResultOfShortOrganizationInfoNcCATIYq.Items, and their setters call the protected
 * RaisePropertyChanged. Each data setter raises PropertyChanged only after storing a changed
 * value, and ExtensionData keeps members this contract does not define.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Represents short information about an organization.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="ShortOrganizationInfo", Namespace="")]
    [global::System.Runtime.Serialization.KnownTypeAttribute(typeof(OBVEVO.CaseBook.CaseBook.AffiliationInfo))]
    [global::System.Runtime.Serialization.KnownTypeAttribute(typeof(OBVEVO.CaseBook.CaseBook.AffiliationItem))]
    [global::System.SerializableAttribute()]
    public class ShortOrganizationInfo : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Subclasses have no field of their own for extension data. They inherit ExtensionData and
        /// therefore use this one.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// Every string member starts as null and stays null when its element is missing on read.
        /// An explicit nil element also ends as null.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressField;
        
        /// <summary>
        /// Capital is a double, so amounts are held in binary floating point, and a value like 0.1
        /// is not stored exactly.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private double CapitalField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ChiefInnField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ChiefNameField;

        /// <summary>
        /// Like the other members, Email is OptionalField, so binary streams without it still
        /// deserialize.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EmailField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EnglishNameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InnField;
        
        /// <summary>
        /// IsBranch defaults to false, so a record read without this element looks like a
        /// non-branch.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsBranchField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KppField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MainOkvedCodeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MainOkvedNameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OgrnField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OkpoField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OpfField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PhoneField;
        
        /// <summary>
        /// RegionCode is 0 when absent, and its long type matches
        /// SearchOrganizationRequest.RegionCode.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private long RegionCodeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RegionNameField;
        
        /// <summary>
        /// This defaults to DateTime.MinValue when not supplied, so an absent date cannot be told
        /// apart from that value.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime RegistrationDateField;

        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ShortNameField;
        
        /// <summary>
        /// Status here is a plain string, unlike the OrganizationStatus enum that
        /// SearchOrganizationRequest uses.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;
        
        /// <summary>
        /// Its Order of 21 places MainOkvedVersion after all of this class's members that have no
        /// Order when serialized.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MainOkvedVersionField;
        
        /// <summary>
        /// One delegate field serves every property of this class and of its subclasses, because
        /// the derived setters call RaisePropertyChanged here.
        /// </summary>
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        /// <summary>
        /// This is not a DataMember. The serializer reaches it through IExtensibleDataObject, and
        /// it carries no change notification.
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
        /// Gets or sets the Address.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Address {
            get {
                return this.AddressField;
            }
            set {
                // A new string with identical text still counts as changed and raises "Address",
                // because only references are compared.
                if ((object.ReferenceEquals(this.AddressField, value) != true)) {
                    this.AddressField = value;
                    this.RaisePropertyChanged("Address");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Capital.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public double Capital {
            get {
                return this.CapitalField;
            }
            set {
                // double.Equals treats NaN as equal to NaN, so assigning NaN twice raises one
                // event. 0.0 and -0.0 are also equal, so switching between them raises nothing and
                // keeps the old sign.
                if ((this.CapitalField.Equals(value) != true)) {
                    this.CapitalField = value;
                    this.RaisePropertyChanged("Capital");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the ChiefInn.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ChiefInn {
            get {
                return this.ChiefInnField;
            }
            set {
                // ChiefInn and Inn are independent fields, and setting one leaves the other
                // untouched.
                if ((object.ReferenceEquals(this.ChiefInnField, value) != true)) {
                    this.ChiefInnField = value;
                    this.RaisePropertyChanged("ChiefInn");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the ChiefName.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ChiefName {
            get {
                return this.ChiefNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ChiefNameField, value) != true)) {
                    this.ChiefNameField = value;
                    this.RaisePropertyChanged("ChiefName");
                }
            }
        }

        /// <summary>
        /// Gets or sets the Email.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Email {
            get {
                return this.EmailField;
            }
            set {
                // Email and Phone are stored as given, with no format check.
                if ((object.ReferenceEquals(this.EmailField, value) != true)) {
                    this.EmailField = value;
                    this.RaisePropertyChanged("Email");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the EnglishName.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string EnglishName {
            get {
                return this.EnglishNameField;
            }
            set {
                // Example: with EnglishName null, setting it to a string raises "EnglishName".
                // Setting it back to null raises the event again, because null and a string are
                // different references.
                if ((object.ReferenceEquals(this.EnglishNameField, value) != true)) {
                    this.EnglishNameField = value;
                    this.RaisePropertyChanged("EnglishName");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Inn.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Inn {
            get {
                return this.InnField;
            }
            set {
                // Inn, Ogrn, Kpp and Okpo are strings, so leading zeros and any length survive
                // unchanged.
                if ((object.ReferenceEquals(this.InnField, value) != true)) {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the IsBranch.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsBranch {
            get {
                return this.IsBranchField;
            }
            set {
                // Setting IsBranch to false on a new instance raises nothing, because false is
                // already the stored default.
                if ((this.IsBranchField.Equals(value) != true)) {
                    this.IsBranchField = value;
                    this.RaisePropertyChanged("IsBranch");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Kpp.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Kpp {
            get {
                return this.KppField;
            }
            set {
                // Kpp is not tied to Inn here, and either can be set without the other.
                if ((object.ReferenceEquals(this.KppField, value) != true)) {
                    this.KppField = value;
                    this.RaisePropertyChanged("Kpp");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the MainOkvedCode.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string MainOkvedCode {
            get {
                return this.MainOkvedCodeField;
            }
            set {
                // MainOkvedCode, MainOkvedName and MainOkvedVersion are set independently, and
                // nothing keeps them consistent with one another.
                if ((object.ReferenceEquals(this.MainOkvedCodeField, value) != true)) {
                    this.MainOkvedCodeField = value;
                    this.RaisePropertyChanged("MainOkvedCode");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the MainOkvedName.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string MainOkvedName {
            get {
                return this.MainOkvedNameField;
            }
            set {
                // MainOkvedName is not looked up from MainOkvedCode; both are stored as supplied.
                if ((object.ReferenceEquals(this.MainOkvedNameField, value) != true)) {
                    this.MainOkvedNameField = value;
                    this.RaisePropertyChanged("MainOkvedName");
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
                // Name and ShortName are separate members, and neither setter touches the other or
                // EnglishName.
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
                // The identity rule means that when the old and new Ogrn are distinct string
                // objects, "Ogrn" is raised even if their text matches.
                if ((object.ReferenceEquals(this.OgrnField, value) != true)) {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Okpo.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Okpo {
            get {
                return this.OkpoField;
            }
            set {
                // Clearing Okpo with null raises the event once, and a second null assignment
                // raises nothing.
                if ((object.ReferenceEquals(this.OkpoField, value) != true)) {
                    this.OkpoField = value;
                    this.RaisePropertyChanged("Okpo");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Opf.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Opf {
            get {
                return this.OpfField;
            }
            set {
                // Opf follows the same rule. No trimming or case normalisation is applied before
                // the comparison.
                if ((object.ReferenceEquals(this.OpfField, value) != true)) {
                    this.OpfField = value;
                    this.RaisePropertyChanged("Opf");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Phone.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Phone {
            get {
                return this.PhoneField;
            }
            set {
                // Phone is compared by reference too. To avoid redundant notifications, callers
                // must reuse the stored instance or compare the text themselves first.
                if ((object.ReferenceEquals(this.PhoneField, value) != true)) {
                    this.PhoneField = value;
                    this.RaisePropertyChanged("Phone");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the RegionCode.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public long RegionCode {
            get {
                return this.RegionCodeField;
            }
            set {
                // long.Equals: replacing 77 with 77 raises nothing, and replacing it with 78
                // raises "RegionCode" once.
                if ((this.RegionCodeField.Equals(value) != true)) {
                    this.RegionCodeField = value;
                    this.RaisePropertyChanged("RegionCode");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the RegionName.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string RegionName {
            get {
                return this.RegionNameField;
            }
            set {
                // RegionName changes independently of RegionCode, so a listener may see one update
                // without the other.
                if ((object.ReferenceEquals(this.RegionNameField, value) != true)) {
                    this.RegionNameField = value;
                    this.RaisePropertyChanged("RegionName");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the RegistrationDate.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime RegistrationDate {
            get {
                return this.RegistrationDateField;
            }
            set {
                // DateTime.Equals looks only at ticks. Changing just the Kind, say from
                // Unspecified to Utc for the same ticks, is not treated as a change, and the
                // stored Kind stays.
                if ((this.RegistrationDateField.Equals(value) != true)) {
                    this.RegistrationDateField = value;
                    this.RaisePropertyChanged("RegistrationDate");
                }
            }
        }

        /// <summary>
        /// Gets or sets the ShortName.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ShortName {
            get {
                return this.ShortNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ShortNameField, value) != true)) {
                    this.ShortNameField = value;
                    this.RaisePropertyChanged("ShortName");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Status.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Status {
            get {
                return this.StatusField;
            }
            set {
                // Any string is accepted for Status, including null, and no list of permitted
                // values is checked.
                if ((object.ReferenceEquals(this.StatusField, value) != true)) {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the MainOkvedVersion.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=21)]
        public string MainOkvedVersion {
            get {
                return this.MainOkvedVersionField;
            }
            set {
                // This is raised with "MainOkvedVersion". The Order on its DataMember affects
                // serialization only, not this notification.
                if ((object.ReferenceEquals(this.MainOkvedVersionField, value) != true)) {
                    this.MainOkvedVersionField = value;
                    this.RaisePropertyChanged("MainOkvedVersion");
                }
            }
        }
        
        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                // In this compare-and-swap loop, the combined delegate is published only if no
                // other thread replaced the field since it was read. Otherwise the returned
                // current value becomes the new starting point.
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
                // Removal mirrors add. When the last subscriber leaves, Delegate.Remove returns
                // null and the field goes back to its unsubscribed state.
                global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler eventHandlerAfterChange;
                do {
                    eventHandlerAfterChange = eventHandler;
                    global::System.ComponentModel.PropertyChangedEventHandler newEventHandler = ((global::System.ComponentModel.PropertyChangedEventHandler)(global::System.Delegate.Remove(eventHandlerAfterChange, value)));
                    // A removal racing with an add on another thread retries instead of
                    // overwriting it, so the add is not lost.
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, newEventHandler, eventHandlerAfterChange);
                }
                while ((eventHandler != eventHandlerAfterChange));
            }
        }
        
        /// <summary>
        /// Raises the PropertyChanged event.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            // The field is read into a snapshot first, so a subscriber added or removed after this
            // read does not affect the current notification.
            global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
            if ((eventHandler != null)) {
                // The sender is this instance, so for an AffiliationInfo or AffiliationItem the
                // handler receives the derived object even for base properties.
                eventHandler(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
