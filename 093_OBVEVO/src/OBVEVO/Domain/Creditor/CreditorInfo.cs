/*
 * Stores fourteen string values: postal address parts, a name, a contact person, phone numbers,
 * registration codes and a director. Each property passes straight through to its private field,
 * so nothing is trimmed, validated or formatted, and every value is null until set.
 */
namespace OBVEVO.Domain.Creditor
{
    public class CreditorInfo
    {
        /// <summary>
        /// The four post fields keep an address in parts, apart from the single-string Address
        /// below. Nothing here keeps the two in step, so code that changes one must update the
        /// other itself.
        /// </summary>
        private string postIndex;
        private string postRegion;
        private string postCity;
        private string postAddress;
        private string name;
        private string address;
        private string contactFirstName;
        private string contactLastName;
        private string contactMiddleName;
        private string phone;
        private string celPhone;
        /// <summary>
        /// OGRN and INN are held as strings, so leading zeros survive and no length or digit check
        /// applies.
        /// </summary>
        private string ogrn;
        private string inn;
        private string director;

        /// <summary>
        /// No member here has a JsonProperty attribute, unlike CreditorBankRequisites, so
        /// Newtonsoft with default settings uses these property names as the keys.
        /// </summary>
        public string PostIndex
        {
            get { return this.postIndex; }
            set { this.postIndex = value; }
        }

        public string PostRegion
        {
            get { return this.postRegion; }
            set { this.postRegion = value; }
        }

        public string PostCity
        {
            get { return this.postCity; }
            set { this.postCity = value; }
        }

        public string PostAddress
        {
            get { return this.postAddress; }
            set { this.postAddress = value; }
        }
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        public string Address
        {
            get { return this.address; }
            set { this.address = value; }
        }
        public string ContactFirstName
        {
            get { return this.contactFirstName; }
            set { this.contactFirstName = value; }
        }

        public string ContactLastName
        {
            get { return this.contactLastName; }
            set { this.contactLastName = value; }
        }

        public string ContactMiddleName
        {
            get { return this.contactMiddleName; }
            set { this.contactMiddleName = value; }
        }

        public string Phone
        {
            get { return this.phone; }
            set { this.phone = value; }
        }

        public string CelPhone
        {
            get { return this.celPhone; }
            set { this.celPhone = value; }
        }

        public string OGRN
        {
            get { return this.ogrn; }
            set { this.ogrn = value; }
        }

        public string INN
        {
            get { return this.inn; }
            set { this.inn = value; }
        }
        public string Director
        {
            get { return this.director; }
            set { this.director = value; }
        }
    }
}
