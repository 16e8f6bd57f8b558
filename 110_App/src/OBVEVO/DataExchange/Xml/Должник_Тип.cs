/*
 * The debtor element with name, ОГРН and ИНН. ОГРН and ИНН are left out of the XML when they are
 * null or made only of spaces.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Тип должника
    /// </summary>
    [Serializable]
    public class Должник_Тип
    {
        /// <summary>
        /// Наименование
        /// </summary>
        [XmlElement]
        public string Наименование { get; set; }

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
        /// Only the space character is trimmed, so "   " is omitted, while a tab or other
        /// whitespace still counts as content.
        /// </summary>
        public bool ShouldSerializeOGRN()
        {
            if (OGRN == null)
                return false;
            else
                return OGRN.Trim(' ') != string.Empty;
        }

        public bool ShouldSerializeINN()
        {
            if (INN == null)
                return false;
            else
                return INN.Trim(' ') != string.Empty;
        }

    }
}
