/*
 * Wraps one page of ShortOrganizationInfo results with its page number, page size, page count and
 * total record count. It is a data contract in its own non-empty contract namespace, not the empty
 * one used by the request and organization types. Items is typed as the base class, and the
 * KnownType attributes on ShortOrganizationInfo let the array hold AffiliationInfo or
 * AffiliationItem instances when read. Like the other contracts, it raises PropertyChanged through
 * RaisePropertyChanged on each real change and keeps unknown members in ExtensionData.
 */
using System.Collections.Generic;

namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Represents the paged result.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="PagedResultOfShortOrganizationInfoNcCATIYq", Namespace="http://schemas.datacontract.org/2004/07/Parcsis.Common.Data")]
    [global::System.SerializableAttribute()]
    public class PagedResultOfShortOrganizationInfoNcCATIYq : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// This is null when the element is absent or never set, and an empty array is a separate
        /// value. A missing list and an empty page can therefore be told apart.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.ShortOrganizationInfo[] ItemsField;
        
        /// <summary>
        /// The four counters are stored as received. The class derives none from another and checks
        /// no relation between them, such as TotalCount against PagesCount times PageSize.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int PageField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int PageSizeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int PagesCountField;
        
        /// <summary>
        /// TotalCount is a long, while PagesCount, Page and PageSize are int. A total above
        /// int.MaxValue (2,147,483,647) still fits here but would overflow if cast to int.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalCountField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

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
        /// Gets or sets the Items.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.ShortOrganizationInfo[] Items {
            get {
                return this.ItemsField;
            }
            set {
                // This is a reference check, so replacing Items with a new array raises "Items"
                // even if it holds the same elements in the same order.
                if ((object.ReferenceEquals(this.ItemsField, value) != true)) {
                    this.ItemsField = value;
                    this.RaisePropertyChanged("Items");
                }
            }
        }

        /// <summary>
        /// Номер страницы.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int Page {
            get {
                return this.PageField;
            }
            set {
                // int.Equals compares values, so assigning Page = 3 twice raises one event. On a
                // fresh instance, Page = 0 raises none because 0 is already stored.
                if ((this.PageField.Equals(value) != true)) {
                    this.PageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }
        
        /// <summary>
        /// Размер страницы.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int PageSize {
            get {
                return this.PageSizeField;
            }
            set {
                // Any int is accepted, zero and negatives included. The setter only compares the
                // new value with the stored one.
                if ((this.PageSizeField.Equals(value) != true)) {
                    this.PageSizeField = value;
                    this.RaisePropertyChanged("PageSize");
                }
            }
        }
        
        /// <summary>
        /// Общее количество страниц.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int PagesCount {
            get {
                return this.PagesCountField;
            }
            set {
                if ((this.PagesCountField.Equals(value) != true)) {
                    this.PagesCountField = value;
                    this.RaisePropertyChanged("PagesCount");
                }
            }
        }
        
        /// <summary>
        /// Общее количество записей.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalCount {
            get {
                return this.TotalCountField;
            }
            set {
                // Example: with TotalCount at 120, assigning 120L again raises nothing, and
                // assigning 121 raises "TotalCount" once.
                if ((this.TotalCountField.Equals(value) != true)) {
                    this.TotalCountField = value;
                    this.RaisePropertyChanged("TotalCount");
                }
            }
        }
        
        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                // Subscribing takes no lock. Concurrent add and remove calls may each loop more
                // than once, and each applies its change to whatever the field held when its
                // exchange succeeded.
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
            // The event arguments carry the property name as a plain string. A listener comparing
            // names must match the exact text each setter passes, such as "PagesCount".
            global::System.ComponentModel.PropertyChangedEventHandler eventHandler = this.PropertyChangedField;
            if ((eventHandler != null)) {
                eventHandler(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
