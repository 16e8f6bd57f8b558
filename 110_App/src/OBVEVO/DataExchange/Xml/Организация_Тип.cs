/*
 * The organisation element of a creditor: name, address, ОГРН, ИНН and head. ИНН and ОГРН are
 * omitted when they are null or spaces only; the other members follow XmlSerializer's defaults.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Тип организации
    /// </summary>
    [Serializable]
    public class Организация_Тип
    {

        /// <summary>
        /// Наименование
        /// </summary>
        [XmlElement]
        public string Наименование { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        [XmlElement]
        public string Адрес { get; set; }

        /// <summary>
        /// ОГРН
        /// </summary>
        [XmlElement(ElementName = "ОГРН")]
        public string OGRN { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [XmlElement(ElementName = "ИНН")]
        public string INN { get; set; }

        /// <summary>
        /// Руководитель
        /// </summary>
        [XmlElement]
        public Руководитель_Организации_Тип Руководитель { get; set; }

        /// <summary>
        /// Only the space character is trimmed, so "  " hides ИНН. FillCreditorContactOrganization
        /// supplies empty strings for missing values, and those are hidden too.
        /// </summary>
        public bool ShouldSerializeINN()
        {
            if (INN == null)
                return false;
            else
                return INN.Trim(' ') != string.Empty;
        }

        public bool ShouldSerializeOGRN()
        {
            if (OGRN == null)
                return false;
            else
                return OGRN.Trim(' ') != string.Empty;
        }

    }
}
