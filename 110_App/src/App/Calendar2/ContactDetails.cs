/*
 * Unvalidated holder of phone, fax, mobile, website, email and other contact strings.
 */
namespace App.Calendar2
{
    public class ContactDetails
    {
        public string Phone;

        public string Fax;

        public string Mobile;

        public string Website;

        public string Email;

        public string OtherContact;
    }
}
