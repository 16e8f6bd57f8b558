/*
 * Identifies the party whose debts are submitted, by tax and registration numbers and by name,
 * each a string under the Cyrillic key in its DataMember. Unlike Debitor, the name property is
 * called FullName, yet both types use the same JSON key.
 */
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
    [DataContract]
    public class Debtor
    {
        /// <summary>
        /// ИНН
        /// </summary>
        [DataMember(Name = "инн")]
        public string Inn { get; set; }
        /// <summary>
        /// ОГРН
        /// </summary>
        [DataMember(Name = "огрн")]
        public string Ogrn { get; set; }
        /// <summary>
        /// СНИЛС
        /// </summary>
        [DataMember(Name = "снилс")]
        public string Snils { get; set; }
        /// <summary>
        /// Наименование / ФИО
        /// </summary>
        [DataMember(Name = "наименование")]
        public string FullName { get; set; }
    }
}
