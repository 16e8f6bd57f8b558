/*
 * Three plain property bags with no logic: a manager record, an address split into four parts, and
 * proxy connection settings. Property names are kept exactly as spelled, and anything that binds
 * them by name depends on that spelling.
 */
namespace OBVEVO.WebForms.ManagerSearchForm
{
    public class ManagerSearchModel
    {
        public string fio { get; set; }
        public string inn { get; set; }
        public string efrsb_numb { get; set; }
        public string sroName { get; set; }
        public string sroRegNum { get; set; }
        public string firstName { get; set; }
        public string middleName { get; set; }
        public string lastName { get; set; }
        public string sro_title { get; set; }
        public string sro_inn { get; set; }
        public string sro_ogrn { get; set; }
        /// <summary>
        /// A single string. SroAdressModel below is a separate type and is not used by this class.
        /// </summary>
        public string sro_adress { get; set; }
        public string public_link { get; set; }
        public string email { get; set; }
        public string phone { get; set; }
    }

    public class SroAdressModel
    {
        public string index { get; set; }
        public string subject { get; set; }
        public string locality { get; set; }
        public string address { get; set; }
    }

    public class ProxySettings
    {
        public bool useProxy { get; set; }
        public string login { get; set; }
        public string password { get; set; }
        public string address { get; set; }
        /// <summary>
        /// The port is kept as text, not as a number.
        /// </summary>
        public string port { get; set; }
    }
}
