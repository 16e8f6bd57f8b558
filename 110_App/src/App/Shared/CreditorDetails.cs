/*
 * Data holder for a creditor's name, code, address, phone, email and website, all strings.
 */
namespace App.Shared
{
    public class CreditorDetails
    {
        public string Name { get; set; }
        public string Code { get; set; }
        public string Address { get; set; }
        public string Phone { get; set; }
        public string Email { get; set; }
        public string Website { get; set; }
    }
}
