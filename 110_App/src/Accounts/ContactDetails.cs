/*
 * Holds four contact strings for one party: email, phone, website and fax. Each is read and
 * written only through its own Get/Set method pair, which stores the value with no checks, so null
 * or empty strings pass straight through.
 */
namespace Accounts
{
    internal class ContactDetails
    {
        private string email;

        private string phone;

        private string website;

        private string fax;

        public string GetEmail()
        {
            return email;
        }

        public void SetEmail(string value)
        {
            email = value;
        }

        public string GetPhone()
        {
            return phone;
        }

        public void SetPhone(string value)
        {
            phone = value;
        }

        public string GetWebsite()
        {
            return website;
        }

        public void SetWebsite(string value)
        {
            website = value;
        }

        public string GetFax()
        {
            return fax;
        }

        public void SetFax(string value)
        {
            fax = value;
        }
    }
}
