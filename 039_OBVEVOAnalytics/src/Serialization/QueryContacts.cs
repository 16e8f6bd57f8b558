/*
 * QueryContacts holds the query text, a page window given by limit, offset and total, the matching
 * ContactLite items and the QueryParams filters of title, address, region and city. ContactLite
 * uses auto-properties while the other two classes use public fields.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System.Windows.Forms;
using System.Collections.Generic;

namespace OBVEVO.Analytics.Serialization
{
    public class QueryContacts
    {
        public string query;
        public IList<ContactLite> items;
        public int limit;
        public int offset;
        public int total;
        /// <summary>
        /// The @ prefix lets the keyword params serve as the field name; the member is named
        /// params.
        /// </summary>
        public QueryParams @params;
    }

    public class QueryParams
    {
        public string title;
        public string address;
        public string region;
        public string city;
    }

    public class ContactLite
    {
        public string ogrn { get; set; }
        public string inn { get; set; }
        public string okpo { get; set; }
        public string stitle { get; set; }
        public string title { get; set; }
        public string fio { get; set; }
        public string address { get; set; }
        public string addressf { get; set; }
        public string date_reg { get; set; }
        public string region { get; set; }
        public string id { get; set; }
    }
}
