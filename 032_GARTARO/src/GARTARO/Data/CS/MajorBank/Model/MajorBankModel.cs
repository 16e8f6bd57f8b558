using Newtonsoft.Json;

namespace GARTARO.Data.CS.MajorBank.Model
{
    /// <summary>
    /// Bank reference record mapped to the lower-case JSON keys of the reference service. Every
    /// field is a string, so codes such as BIK or INN keep their leading zeros.
    /// </summary>
    public class MajorBankModel
    {
        /// <summary>
        /// ID по референс-буку.
        /// </summary>
        [JsonProperty("id")]
        public string Id { get; set; }

        /// <summary>
        /// Полное название банка.
        /// </summary>
        [JsonProperty("fullname")]
        public string FullName { get; set; }

        /// <summary>
        /// Короткое название банка.
        /// </summary>
        [JsonProperty("shortname")]
        public string ShortName { get; set; }

        /// <summary>
        /// Указывается ИНН банка
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// Указывается БИК банка
        /// </summary>
        [JsonProperty("bik")]
        public string BIK { get; set; }

        /// <summary>
        /// Указывается ОГРН банка
        /// </summary>
        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        /// <summary>
        /// Указывается ОКПО банка
        /// </summary>
        [JsonProperty("okpo")]
        public string OKPO { get; set; }

        /// <summary>
        /// Указывается ФИО руководителя
        /// </summary>
        [JsonProperty("fio")]
        public string FIO { get; set; }

        /// <summary>
        /// Указывается адрес банка или контактная информация банка
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }

        /// <summary>
        /// Указывается полный адрес банка
        /// </summary>
        [JsonProperty("address_full")]
        public string AddressFull { get; set; }

        /// <summary>
        /// Регион банка
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }

        /// <summary>
        /// Корреспондентский счет банка
        /// </summary>
        [JsonProperty("cAccount")]
        public string CorrespondentAccount { get; set; }
    }
}
