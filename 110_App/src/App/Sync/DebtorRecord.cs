/*
 * Holds a debtor's record on top of EntityBase, with text fields, a provider, billing and contact
 * addresses, party details and a ModelBase details object. Its getters hide the base ones with new
 * and return this class's own fields, so Identifier() gives the label string here while
 * Identifier(Guid) still sets the base GUID. The setters store the reference they are given, so
 * later edits to those objects show through the record.
 */
using App.Data5;

namespace App.Sync
{
    public class DebtorRecord : EntityBase
    {

        public DebtorRecord()
        {
            // These calls go to EntityBase's setters, so the base deleted flag starts true while
            // this class's own isDeleted field, read by Kind(), starts false.
            base.Kind(Category.None);
            base.IsDeleted(true);
        }
        public new string Identifier()
        {
            return this.label;
        }
        public new void Label(string value)
        {
            this.label = value;
        }
        public new bool Kind()
        {
            return this.isDeleted;
        }
        public new void IsDeleted(bool value)
        {
            this.isDeleted = value;
        }
        public new string IsDeleted()
        {
            return this.reason;
        }
        public void Reason(string value)
        {
            this.reason = value;
        }
        public new string Label()
        {
            return this.remarks;
        }
        public void Remarks(string value)
        {
            this.remarks = value;
        }
        public string Summary()
        {
            return this.summary;
        }
        public void Summary(string value)
        {
            this.summary = value;
        }
        public ProviderRecord Provider()
        {
            return this.provider;
        }
        public void Provider(ProviderRecord value)
        {
            this.provider = value;
        }
        public PostalAddress BillingAddress()
        {
            return this.billingAddress;
        }
        public void BillingAddress(PostalAddress value)
        {
            this.billingAddress = value;
        }
        public PostalAddress ContactAddress()
        {
            return this.contactAddress;
        }
        public void ContactAddress(PostalAddress value)
        {
            this.contactAddress = value;
        }
        public PartyDetails Party()
        {
            return this.party;
        }
        public void Party(PartyDetails value)
        {
            this.party = value;
        }
        public ModelBase Details()
        {
            return this.details;
        }
        /// <summary>
        /// Any ModelBase subtype fits here, such as DocumentDetails or StructedBankDetails.
        /// </summary>
        public void Details(ModelBase value)
        {
            this.details = value;
        }

        private string label;

        private bool isDeleted;

        private string reason;

        private string remarks;

        private string summary;

        private ProviderRecord provider;


        private PostalAddress billingAddress;

        private PostalAddress contactAddress;

        private PartyDetails party;


        private ModelBase details;
    }
}
