/*
 * Holds five passport fields as strings, each starting empty rather than null, with
 * Newtonsoft.Json names and a field-by-field Equals.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorFamily.Heirs
{
    public class HeirPassport
    {
        private string serial = string.Empty;
        private string number = string.Empty;
        private string givenBy = string.Empty;
        private string givenCode = string.Empty;
        private string givenDate = string.Empty;

        [JsonProperty("serial")]
        public string Serial { get => serial; set => serial = value; }
        [JsonProperty("number")]
        public string Number { get => number; set => number = value; }
        [JsonProperty("givenBy")]
        public string GivenBy { get => givenBy; set => givenBy = value; }
        [JsonProperty("givenCode")]
        public string GivenCode { get => givenCode; set => givenCode = value; }
        [JsonProperty("givenDate")]
        public string GivenDate { get => givenDate; set => givenDate = value; }

        /// <summary>
        /// Returns true only when all five strings match exactly and case-sensitively; a null
        /// argument throws inside the try and the catch returns false. Being an overload rather
        /// than an override of object.Equals, it is not used by collections that rely on default
        /// equality.
        /// </summary>
        public bool Equals(HeirPassport heirPassport)
        {
            try
            {
                return this.Serial == heirPassport.Serial
                    && this.Number == heirPassport.Number
                    && this.GivenBy == heirPassport.GivenBy
                    && this.GivenCode == heirPassport.GivenCode
                    && this.GivenDate == heirPassport.GivenDate;
            }
            catch
            {
                return false;
            }
        }
    }
}
