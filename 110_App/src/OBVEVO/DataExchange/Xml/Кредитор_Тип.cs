using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Тип кредитора
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Физическое_лицо_Тип))]
    [XmlInclude(typeof(Организация_Тип))]
    [XmlInclude(typeof(Требование_Тип))]
    public class Кредитор_Тип
    {
        /// <summary>
        /// Если true - Кредитор является организацией. Если false - Физ. лицом.
        /// В классе есть два свойства: Организация - если true и ФЛ - если false - Это выбор в схеме. Одно выводится другое нет.
        /// Это связанные свойства. false - значит ФЛ, а не организация.
        /// </summary>
        [XmlIgnore]
        public bool IsOrganization { get; set; }

        /// <summary>
        /// идентификатор
        /// </summary>
        [XmlElement]
        public Guid ID_Кредитора { get; set; }

        /// <summary>
        /// Организация
        /// </summary>
        [XmlElement(ElementName = "Организация")]
        public Организация_Тип Organization { get; set; }

        /// <summary>
        /// ФЛ
        /// </summary>
        [XmlElement(ElementName = "Физическое_лицо")]
        public Физическое_лицо_Тип FL { get; set; }

        /// <summary>
        /// Адрес почтовых уведомлений
        /// </summary>
        [XmlElement(ElementName = "Адрес_почтовых_уведомлений")]
        public string PostAdress { get; set; }

        /// <summary>
        /// Телефоны
        /// </summary>
        [XmlElement(ElementName = "Контактные_телефоны")]
        public string Phones { get; set; }

        /// <summary>
        /// Банковские реквизиты
        /// </summary>
        [XmlElement(ElementName = "Банковские_реквизиты")]
        public Банковские_Реквизиты_Тип BankData { get; set; }

        /// <summary>
        /// Требования
        /// </summary>
        [XmlArray(ElementName = "Требования", IsNullable = false)]
        [XmlArrayItem(ElementName = "Требование", IsNullable = false)]
        public Требование_Тип[] Claims { get; set; }

        /// <summary>
        /// Defaults to organisation, so without a call to FillCreditorContact the Организация
        /// element is chosen, unless it is null and FL is set.
        /// </summary>
        public Кредитор_Тип()
        {
            IsOrganization = true;
        }

        #region ShouldSerialize
        /// <summary>
        /// Only one of Organization and FL is ever written, picked by IsOrganization as the schema
        /// choice requires; FL is written instead when Organization is null and FL is set.
        /// </summary>
        public bool ShouldSerializeOrganization()
        {
            return IsOrganization && (Organization != null || FL == null);
        }

        public bool ShouldSerializeFL()
        {
            return !ShouldSerializeOrganization();
        }

        public bool ShouldSerializePostAdress()
        {
            return !string.IsNullOrEmpty(PostAdress);
        }

        public bool ShouldSerializePhones()
        {
            return !string.IsNullOrEmpty(Phones);
        }

        /// <summary>
        /// A creditor whose Claims array is empty writes no Требования element.
        /// </summary>
        public bool ShouldSerializeClaims()
        {
            return Claims != null && Claims.Length > 0;
        }

        public bool ShouldSerializeBankData()
        {
            return BankData != null;
        }
        #endregion

    }
}
