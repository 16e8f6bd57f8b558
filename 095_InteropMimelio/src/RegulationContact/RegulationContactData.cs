using System.Runtime.Serialization;

namespace Interop.Mimelio.RegulationContact
{
    /// <summary>
    /// Данные об органе регулирования для использования в методах API
    /// </summary>
    [DataContract]
    public class RegulationContactData
    {
        /// <summary>
        /// Уникальный идентификатор контролирующего органа
        /// </summary>
        [DataMember(Name = "uid")]
        public string UID { get; set; }
        /// <summary>
        /// Краткое название контролирующего органа
        /// </summary>
        [DataMember(Name = "stitle")]
        public string ShortTitle { get; set; }

        /// <summary>
        /// Полное название контролирующего органа
        /// </summary>
        [DataMember(Name = "title")]
        public string FullTitle { get; set; }

        /// <summary>
        /// Адрес органа регулирования
        /// </summary>
        [DataMember(Name = "address")]
        public string Address { get; set; }

        /// <summary>
        /// Поле для отображения
        /// </summary>
        [DataMember(Name = "selected_name")]
        public string SelectedName { get; set; }
    }
}
