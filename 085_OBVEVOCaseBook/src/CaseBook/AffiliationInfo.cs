/*
 * Extends the organization record from ShortOrganizationInfo with arrays of affiliated items and
 * founders plus a ChiefPost string, and inherits every base member, the ExtensionData store and
 * the change event. Its setters call the base class's protected RaisePropertyChanged, so
 * subscribers to the inherited PropertyChanged event also hear about these three members.
 */
namespace OBVEVO.CaseBook.CaseBook {
    /// <summary>
    /// Represents information about affiliated organizations.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="AffiliationInfo", Namespace="")]
    [global::System.SerializableAttribute()]
    public class AffiliationInfo : OBVEVO.CaseBook.CaseBook.ShortOrganizationInfo {
        
        /// <summary>
        /// When written, these derived members follow all base members, including the ordered
        /// MainOkvedVersion, and sort alphabetically among themselves because none sets an Order.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.AffiliationItem[] AffiliatedField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ChiefPostField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FounderInfo[] FoundersField;

        /// <summary>
        /// Gets or sets the Affiliated.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.AffiliationItem[] Affiliated {
            get {
                return this.AffiliatedField;
            }
            set {
                // Arrays are compared by reference only. Editing elements of the stored array in
                // place raises no event; only assigning another array instance, or null, does.
                if ((object.ReferenceEquals(this.AffiliatedField, value) != true)) {
                    this.AffiliatedField = value;
                    this.RaisePropertyChanged("Affiliated");
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the ChiefPost.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string ChiefPost {
            get {
                return this.ChiefPostField;
            }
            set {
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
                // The setter keeps the caller's array itself, so later changes the caller makes to
                // its elements show through this property.
                if ((object.ReferenceEquals(this.FoundersField, value) != true)) {
                    this.FoundersField = value;
                    this.RaisePropertyChanged("Founders");
                }
            }
        }
    }
}
