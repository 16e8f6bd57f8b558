/*
 * Holds a debtor's name, address, inn and ogrn as unchecked plain strings.
 */
namespace App.Contacts
{
    using Newtonsoft.Json;
    using Newtonsoft.Json.Serialization;

    internal class DebitorInfo
    {
        public string name { get; set; }
        public string address { get; set; }
        public string inn { get; set; }
        public string ogrn { get; set; }
    }
}
