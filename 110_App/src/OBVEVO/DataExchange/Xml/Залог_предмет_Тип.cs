using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Предмет залога в суде
    /// </summary>
    [Serializable]
    public class Залог_предмет_Тип
    {
        /// <summary>
        /// текстом
        /// </summary>
        [XmlElement]
        public string Текстом { get; set; }

        /// <summary>
        /// Empty text by default, so the subject element is written with empty content, not
        /// dropped.
        /// </summary>
        public Залог_предмет_Тип()
        {
            this.Текстом = string.Empty;
        }
    }
}
