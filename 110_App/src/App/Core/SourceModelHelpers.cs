/*
 * Three plain data holders whose properties each read and write one private field, with no checks,
 * defaults or other logic. The property names and the field names do not line up, so code that
 * reads the private fields by name sees different names than callers of the properties. An unset
 * string property returns null, and an unset bool returns false.
 */
namespace App.Core
{
    /// <summary>
    /// The fifteen properties map one-to-one onto the fifteen fields in declaration order:
    /// FirstName stores into inn, LastName into ogrn, Email into shortName, and so on down to
    /// Mobile, which stores into DublicateOgrn.
    /// </summary>
    public class Profile 
    {
        private string inn;
        private string ogrn;
        private string shortName;
        private string fullName;
        private string address;
        private string e_Mail;
        private string phone;
        private string tag;
        private string org_NormalName;
        private string eGRULNumber;
        private string return_message;
        private string return_status;
        private string DublicateDetails;
        private string DublicateInn;
        private string DublicateOgrn;

        public string FirstName { get => inn; set => inn = value; }
        public string LastName { get => ogrn; set => ogrn = value; }
        public string Email { get => shortName; set => shortName = value; }
        public string Phone { get => fullName; set => fullName = value; }
        public string Street { get => address; set => address = value; }
        public string City { get => e_Mail; set => e_Mail = value; }
        public string Region { get => phone; set => phone = value; }
        public string PostalCode { get => tag; set => tag = value; }
        public string Country { get => org_NormalName; set => org_NormalName = value; }
        public string Company { get => eGRULNumber; set => eGRULNumber = value; }
        public string Department { get => return_message; set => return_message = value; }
        public string Notes { get => return_status; set => return_status = value; }
        public string Website { get => DublicateDetails; set => DublicateDetails = value; }
        public string Fax { get => DublicateInn; set => DublicateInn = value; }
        public string Mobile { get => DublicateOgrn; set => DublicateOgrn = value; }
    }

    /// <summary>
    /// Host, Port, UserName and Password store into ogrn, rn_mrfo_number, rn_mrfo_type and
    /// egrul_number, in that order. Port is held as a string, so no numeric range is checked.
    /// </summary>
    public class Credentials
    {
        private string ogrn;
        private string rn_mrfo_number;
        private string rn_mrfo_type;
        private string egrul_number;

        public string Host { get => ogrn; set => ogrn = value; }
        public string Port { get => rn_mrfo_number; set => rn_mrfo_number = value; }
        public string UserName { get => rn_mrfo_type; set => rn_mrfo_type = value; }
        public string Password { get => egrul_number; set => egrul_number = value; }
    }

    /// <summary>
    /// Enabled is backed by fl. Label, Description, Tag and Value store into org_NormalName,
    /// egrul_number, inn and ogrn respectively.
    /// </summary>
    public class Preferences
    {
        private bool fl;
        private string org_NormalName;
        private string egrul_number;
        private string inn;
        private string ogrn;

        public bool Enabled { get => fl; set => fl = value; }
        public string Label { get => org_NormalName; set => org_NormalName = value; }
        public string Description { get => egrul_number; set => egrul_number = value; }
        public string Tag { get => inn; set => inn = value; }
        public string Value { get => ogrn; set => ogrn = value; }
    }
}
