using System;
using System.Runtime.Serialization;

namespace GARTARO.Data.CS.RegulationContacts.Model
{
    /// <summary>
    /// Модель регулирующего контакта.
    /// </summary>
    [DataContract]
    public class RegulationContactModel
    {
        #region Свойства

        /// <summary>
        /// Id регулирующего контакта.
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// ИД Должника.
        /// </summary>
        [DataMember(Name = "debtor_id")]
        public Guid DebtorID { get; set; }

        /// <summary>
        /// ИД Контакта типа регулирующий.
        /// </summary>
        public Guid ContactID { get; set; }

        /// <summary>
        /// Тип контакта.
        /// </summary>
        [DataMember(Name = "type")]
        public string ContactType { get; set; }

        /// <summary>
        /// Наименование контакта типа регулирующий
        /// </summary>
        [DataMember(Name = "title")]
        public string ShortName { get; set; }

        /// <summary>
        /// Адрес регулирующего контакта
        /// </summary>
        [DataMember(Name = "address")]
        public string Address { get; set; }

        /// <summary>
        /// Код региона
        /// </summary>
        public int RegionCode { get; set; }

        /// <summary>
        /// Уникальный ID регулирующего контакта.
        /// </summary>

        [DataMember(Name = "uid")]
        public string UID { get; set; }

        /// <summary>
        /// Признак разрешения отправки.
        /// </summary>
        [DataMember(Name = "sendAllowed")]
        public bool SendAllowed { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [DataMember(Name = "inn")]
        public string INN { get; set; }

        #endregion Свойства
    }
}
