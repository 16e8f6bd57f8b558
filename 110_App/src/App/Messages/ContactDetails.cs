/*
 * Carries a party's phone, email, fax and website as plain strings.
 */
namespace App.Messages
{
    public class ContactDetails
    {
        public string Phone { get; set; }

        public string Email { get; set; }

        public string Fax { get; set; }

        public string Website { get; set; }
    }
}
