/*
 * Holds an heir's passport details as strings and offers a field-by-field equality check between
 * two passports.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor
{
    public class HeirPassport
    {
        /// <summary>
        /// Every field starts as an empty string rather than null, so two freshly created passports
        /// compare equal in Equals.
        /// </summary>
        private string _serial = string.Empty;
        private string _number = string.Empty;
        private string _givenBy = string.Empty;
        private string _givenCode = string.Empty;
        private string _givenDate = string.Empty;


        /// <summary>
        /// Серия паспорта
        /// </summary>
        [JsonProperty("serial")]
        public string Serial { get => _serial; set => _serial = value; }

        /// <summary>
        /// Номер паспорта
        /// </summary>
        [JsonProperty("number")]
        public string Number { get => _number; set => _number = value; }

        /// <summary>
        /// Кем выдан
        /// </summary>
        [JsonProperty("givenBy")]
        public string GivenBy { get => _givenBy; set => _givenBy = value; }

        /// <summary>
        /// Код подразделения
        /// </summary>
        [JsonProperty("givenCode")]
        public string GivenCode { get => _givenCode; set => _givenCode = value; }

        /// <summary>
        /// Дата выдачи
        /// </summary>
        [JsonProperty("givenDate")]
        public string GivenDate { get => _givenDate; set => _givenDate = value; }

        /// <summary>
        /// Overloads rather than overrides object.Equals, so collections and calls through an
        /// object reference use reference equality instead; string == here is ordinal and
        /// case-sensitive.
        /// </summary>
        public bool Equals(HeirPassport heirPassport)
        {
            // A null argument throws when its members are read; the catch turns that into false.
            try
            {
                return Serial == heirPassport.Serial &&
                Number == heirPassport.Number &&
                GivenBy == heirPassport.GivenBy &&
                GivenCode == heirPassport.GivenCode &&
                GivenDate == heirPassport.GivenDate;
            }
            catch
            {
                return false;
            }
        }
    }
}
