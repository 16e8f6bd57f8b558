/*
 * Describes one affiliated organization as a ShortOrganizationInfo subtype that adds ChiefPost,
 * Founders, StatusDate and a Type of AffiliationType. It shares the base class's change event and
 * extension data. Reference-typed members are compared by identity in their setters, and
 * value-typed ones with Equals.
 */
namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// Represents information about an affiliated organization.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="AffiliationItem", Namespace="")]
    [global::System.SerializableAttribute()]
    public class AffiliationItem : OBVEVO.CaseBook.CaseBook.ShortOrganizationInfo {
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ChiefPostField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FounderInfo[] FoundersField;
        
        /// <summary>
        /// Unset, this field holds DateTime.MinValue, which is also what binary deserialization
        /// leaves when the stream lacks it.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime StatusDateField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.AffiliationType TypeField;

        /// <summary>
        /// Gets or sets the ChiefPost.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ChiefPost {
            get {
                return this.ChiefPostField;
            }
            set {
                // ChiefPost and Founders here are separate members from those on AffiliationInfo.
                // Both types derive from ShortOrganizationInfo, but neither derives from the
                // other.
                if ((object.ReferenceEquals(this.ChiefPostField, value) != true)) {
                    this.ChiefPostField = value;
                    this.RaisePropertyChanged("ChiefPost");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Founders.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.FounderInfo[] Founders {
            get {
                return this.FoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.FoundersField, value) != true)) {
                    this.FoundersField = value;
                    this.RaisePropertyChanged("Founders");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the StatusDate.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime StatusDate {
            get {
                return this.StatusDateField;
            }
            set {
                // DateTime.Equals compares ticks only. Assigning the same instant with a different
                // DateTimeKind raises no event and leaves the old Kind in place.
                if ((this.StatusDateField.Equals(value) != true)) {
                    this.StatusDateField = value;
                    this.RaisePropertyChanged("StatusDate");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the Type.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.AffiliationType Type {
            get {
                return this.TypeField;
            }
            set {
                // Equals on the enum compares underlying values. A new instance starts at the zero
                // value, so assigning that value first raises nothing.
                if ((this.TypeField.Equals(value) != true)) {
                    this.TypeField = value;
                    this.RaisePropertyChanged("Type");
                }
            }
        }
    }
}
