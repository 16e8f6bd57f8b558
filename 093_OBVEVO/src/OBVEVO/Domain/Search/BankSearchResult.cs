/*
 * Maps one bank entry returned by a search as JSON onto string and boolean properties through
 * Newtonsoft.Json attributes; each property reads and writes its own field, which starts null or
 * false.
 */
namespace OBVEVO.Domain.Search
{
    using Newtonsoft.Json;

    public class BankSearchResult
    {
        string _id = null;
        [JsonProperty("id")]
        public string Id { get { return _id; } set { _id = value; } }

        string _title = null;
        [JsonProperty("title")]
        public string Title { get { return _title; } set { _title = value; } }

        string _shortTitle = null;
        /// <summary>
        /// The JSON key is "stitle", so renaming ShortTitle does not change the wire format.
        /// </summary>
        [JsonProperty("stitle")]
        public string ShortTitle { get { return _shortTitle; } set { _shortTitle = value; } }

        string _inn = null;
        [JsonProperty("inn")]
        public string INN { get { return _inn; } set { _inn = value; } }

        string _ogrn = null;
        [JsonProperty("ogrn")]
        public string OGRN { get { return _ogrn; } set { _ogrn = value; } }

        string _city = null;
        [JsonProperty("city")]
        public string City { get { return _city; } set { _city = value; } }

        string _address = null;
        [JsonProperty("address")]
        public string Address { get { return _address; } set { _address = value; } }

        bool _isStructured = false;
        /// <summary>
        /// This key is in snake case, unlike most keys here; if it is absent, the field keeps
        /// false.
        /// </summary>
        [JsonProperty("is_structured")]
        public bool IsStructured { get { return _isStructured; } set { _isStructured = value; } }

        string _bik = null;
        /// <summary>
        /// BIK and CorrespondentAccount read the prefixed keys "bank_bik" and "bank_korrschet",
        /// while Bank in ContactSearchResult.cs uses unprefixed "bik" and "korrschet" for its
        /// similarly named properties.
        /// </summary>
        [JsonProperty("bank_bik")]
        public string BIK { get { return _bik; } set { _bik = value; } }

        string _cor_schet = null;
        [JsonProperty("bank_korrschet")]
        public string CorrespondentAccount { get { return _cor_schet; } set { _cor_schet = value; } }
    }
}
