/*
 * Collects the criteria of an organization search: free-text fields, paging and limit numbers, a
 * branch flag and two enum selectors. Each data member's setter stores a value only when it
 * differs and then reports it through RaisePropertyChanged to PropertyChanged subscribers. No
 * member is required or validated here, so an unset criterion is written with its type's default:
 * null strings, zero numbers, false and the zero enum value. Members the contract does not define
 * are kept in ExtensionData.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Represents a SearchOrganization operation request.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="SearchOrganizationRequest", Namespace="")]
    [global::System.SerializableAttribute()]
    public class SearchOrganizationRequest : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// Unknown members received while reading land here. No data setter touches it; it changes
        /// only through ExtensionData.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressField;
        
        /// <summary>
        /// ChiefName and Name are separate criteria, and nothing here combines them or requires
        /// either.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ChiefNameField;
        
        /// <summary>
        /// Each member is written whether set or not, so the zero default of Count or Page looks
        /// the same on the wire as an explicit zero.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int CountField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InnField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NameField;
        
        /// <summary>
        /// This defaults to false, so a request that never sets NeedBranches sends false.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool NeedBranchesField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OgrnField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int PageField;
        
        /// <summary>
        /// RegionCode has the same long type as ShortOrganizationInfo.RegionCode.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private long RegionCodeField;
        
        /// <summary>
        /// This holds an OrganizationStatus, whereas ShortOrganizationInfo.Status is a string, so
        /// the two Status members are not of the same type.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.OrganizationStatus StatusField;
        
        /// <summary>
        /// Because of Order=10, the serialized form lists the ten members without an Order first,
        /// alphabetically: Address, ChiefName, Count, Inn, Name, NeedBranches, Ogrn, Page,
        /// RegionCode, Status. SearchMode, Okved and Okved2 follow by ascending Order.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FuzzyModeEnum SearchModeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OkvedField;
        
        /// <summary>
        /// Okved2 carries Order 12, the highest here, so it is serialized last.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string Okved2Field;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        /// <summary>
        /// Assigning ExtensionData replaces the stored object without any change check or event.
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
                // This is an identity check: two separate strings holding the same address still
                // count as different and raise "Address".
                if ((object.ReferenceEquals(this.AddressField, value) != true)) {
                    this.AddressField = value;
                    this.RaisePropertyChanged("Address");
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
        /// Получает или устанавливает максимальное число записей
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int Count {
            get {
                return this.CountField;
            }
            set {
                // This is a value check: with Count at 50, assigning 50 again does nothing, while
                // assigning 20 stores it and raises "Count".
                if ((this.CountField.Equals(value) != true)) {
                    this.CountField = value;
                    this.RaisePropertyChanged("Count");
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
                // Inn is kept as a string, so leading zeros and any length pass through unchanged.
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
                if ((object.ReferenceEquals(this.NameField, value) != true)) {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }
        
        /// <summary>
        /// Возвращать ли организации с филиалами
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public bool NeedBranches {
            get {
                return this.NeedBranchesField;
            }
            set {
                // Example: changing NeedBranches from false to true raises the event, and
                // assigning true again does not.
                if ((this.NeedBranchesField.Equals(value) != true)) {
                    this.NeedBranchesField = value;
                    this.RaisePropertyChanged("NeedBranches");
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
        /// Номер страницы для постраничной выдачи результатов
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int Page {
            get {
                return this.PageField;
            }
            set {
                // The same value rule as Count applies. No range is enforced, so a negative page
                // number is stored as given.
                if ((this.PageField.Equals(value) != true)) {
                    this.PageField = value;
                    this.RaisePropertyChanged("Page");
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
                // long.Equals compares the full 64-bit value. A fresh request holds 0, so
                // assigning 0 raises nothing.
                if ((this.RegionCodeField.Equals(value) != true)) {
                    this.RegionCodeField = value;
                    this.RaisePropertyChanged("RegionCode");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Status.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.OrganizationStatus Status {
            get {
                return this.StatusField;
            }
            set {
                // Enum Equals compares underlying values, so any value of that underlying type is
                // stored, whether or not it names an OrganizationStatus member.
                if ((this.StatusField.Equals(value) != true)) {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }
        
        /// <summary>
        /// Флаг поиска и/или сравнения слов с учетом словоизменения.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public OBVEVO.CaseBook.CaseBook.FuzzyModeEnum SearchMode {
            get {
                return this.SearchModeField;
            }
            set {
                // Example: SearchMode starts at the enum's zero value. Assigning that same value
                // raises nothing; any other value raises "SearchMode".
                if ((this.SearchModeField.Equals(value) != true)) {
                    this.SearchModeField = value;
                    this.RaisePropertyChanged("SearchMode");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Okved.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=11)]
        public string Okved {
            get {
                return this.OkvedField;
            }
            set {
                // Okved and Okved2 are independent strings, and setting one never changes or
                // clears the other.
                if ((object.ReferenceEquals(this.OkvedField, value) != true)) {
                    this.OkvedField = value;
                    this.RaisePropertyChanged("Okved");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Okved2.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=12)]
        public string Okved2 {
            get {
                return this.Okved2Field;
            }
            set {
                if ((object.ReferenceEquals(this.Okved2Field, value) != true)) {
                    this.Okved2Field = value;
                    // This is raised with the exact text "Okved2", so listeners keyed on
                    // nameof(Okved2) see it.
                    this.RaisePropertyChanged("Okved2");
                }
            }
        }
        
        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                // This is the same lock-free subscribe loop: CompareExchange is retried until the
                // field still matches the snapshot the new delegate was built from.
                var eventHandler = this.PropertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler eventHandlerAfterChange;
                do {
                    eventHandlerAfterChange = eventHandler;
                    var newEventHandler = (global::System.ComponentModel.PropertyChangedEventHandler)global::System.Delegate.Combine(eventHandlerAfterChange, value);
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, newEventHandler, eventHandlerAfterChange);
                }
                while ((eventHandler != eventHandlerAfterChange));
            }
            remove {
                // Unsubscribing a handler that was never added leaves the field as it was, but the
                // loop still performs one CompareExchange.
                var eventHandler = this.PropertyChangedField;
                global::System.ComponentModel.PropertyChangedEventHandler eventHandlerAfterChange;
                do {
                    eventHandlerAfterChange = eventHandler;
                    var newEventHandler = (global::System.ComponentModel.PropertyChangedEventHandler)global::System.Delegate.Remove(eventHandlerAfterChange, value);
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
            // With no handlers, no event object is allocated. With handlers, one
            // PropertyChangedEventArgs is built per change and shared by all of them.
            if ((eventHandler != null)) {
                eventHandler(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
