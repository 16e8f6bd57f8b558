/*
 * Holds one sending post office returned by the Russian Post API. It reads the postcode and
 * address from hyphenated JSON keys and joins them into a single display string.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class UserShippingPoint
    {
        /// <summary>
        /// Индекс ОПС
        /// </summary>
        [DataMember(Name = "operator-postcode")]
        public string OperatorPostCode { get; set; }


        /// <summary>
        /// Адрес ОПС
        /// </summary>
        [DataMember(Name = "ops-address")]
        public string OperatorPostAddress { get; set; }

        /// <summary>
        /// Отображаемое пользователю имя
        /// </summary>
        public string ReadableName
        {
            // With code "101000" and address "X" this returns "101000, X"; a null or empty code
            // returns the address alone, with no leading comma.
            get { return string.IsNullOrEmpty(OperatorPostCode) ? OperatorPostAddress : string.Format("{0}, {1}", OperatorPostCode, OperatorPostAddress); }
        }
    }
}
