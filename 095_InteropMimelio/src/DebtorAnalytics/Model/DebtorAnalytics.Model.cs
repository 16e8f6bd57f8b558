using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
    /// <summary>
    /// Класс-модель для должника
    /// </summary>
    [DataContractAttribute()]
    public class Debitor
    {
        /// <summary>
        /// ОГРН
        /// </summary>
        [DataMemberAttribute(Name = "огрн")]
        public string Ogrn { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [DataMemberAttribute(Name = "инн")]
        public string Inn { get; set; }

        /// <summary>
        /// СНИЛС
        /// </summary>
        [DataMemberAttribute(Name = "снилс")]
        public string Snils { get; set; }

        /// <summary>
        /// Название
        /// </summary>
        [DataMemberAttribute(Name = "наименование")]
        public string Title { get; set; }
    }
}
