using System.Runtime.Serialization;

namespace Interop.Mimelio.PhysContact.Model
{
    /// <summary>
    /// Данные физ. лица ЕГРИП
    /// </summary>
    [DataContract]
    public class PhysContactData
    {
        /// <summary>
        /// Фамилия
        /// </summary>
        [DataMember(Name = "surname")]
        public string LastName { get; set; }
        /// <summary>
        /// Имя
        /// </summary>
        [DataMember(Name = "name")]
        public string FirstName { get; set; }
        /// <summary>
        /// Отчество
        /// </summary>
        [DataMember(Name = "middle_name")]
        public string MiddleName { get; set; }
        /// <summary>
        /// ИНН
        /// </summary>
        [DataMember(Name = "inn")]
        public string Inn { get; set; }
        /// <summary>
        /// ОГРНИП
        /// </summary>
        [DataMember(Name = "ogrn")]
        public string Ogrnip { get; set; }
        /// <summary>
        /// ОКВЭД
        /// </summary>
        [DataMember(Name = "okved")]
        public string Okved { get; set; }
        /// <summary>
        /// Адрес
        /// </summary>
        [DataMember(Name = "address")]
        public string Address { get; set; }
    }
}
