using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
    /// <summary>
    /// A third party owing money to the debtor. The Cyrillic DataMember names are the JSON keys the
    /// service expects. Any missing identifier is left null.
    /// </summary>
    [DataContract]
    public class Debitor
    {
        /// <summary>
        /// ОГРН (если имеется)
        /// </summary>
        [DataMember(Name = "огрн")]
        public string Ogrn { get; set; }

        /// <summary>
        /// ИНН (если имеется)
        /// </summary>
        [DataMember(Name = "инн")]
        public string Inn { get; set; }

        /// <summary>
        /// СНИЛС (если имеется)
        /// </summary>
        [DataMember(Name = "снилс")]
        public string Snils { get; set; }

        /// <summary>
        /// Наименование/ФИО
        /// </summary>
        [DataMember(Name = "наименование")] 
        public string Title { get; set; }
    }
}
