/*
 * The pledge element of a claim. Its constructor fills every member, so all fields are written
 * unless Item is set to null.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    [Serializable]
    [XmlInclude(typeof(Залог_предмет_Тип))]
    public class Залог_Тип
    {
        /// <summary>
        /// Основания
        /// </summary>
        [XmlElement]
        public string Основания { get; set; }

        /// <summary>
        /// Сумма требования
        /// </summary>
        [XmlElement]
        public decimal? Размер_залогового_обеспечения { get; set; }

        /// <summary>
        /// Предмет залога
        /// </summary>
        [XmlElement("Предмет")]
        public Залог_предмет_Тип Item { get; set; }

        /// <summary>
        /// Контроль видимости поля: предмет залога
        /// </summary>
        public bool ShouldSerializeItem()
        {
            return Item != null;
        }

        /// <summary>
        /// Because of these defaults, a fresh pledge serializes with an empty basis, a size of 0
        /// and an empty Предмет, rather than with missing elements.
        /// </summary>
        public Залог_Тип()
        {
            this.Основания = string.Empty;
            this.Размер_залогового_обеспечения = 0;
            this.Item = new Залог_предмет_Тип();
        }

    }

}
