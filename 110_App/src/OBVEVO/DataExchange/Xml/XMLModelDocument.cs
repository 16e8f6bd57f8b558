using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Документы
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(Документ_отправитель_Тип))]
    public class Документ_Тип
    {
        /// <summary>
        /// вид
        /// </summary>
        [XmlElement]
        public string Вид { get; set; }

        /// <summary>
        /// отправитель
        /// </summary>
        [XmlElement("Отправитель")]
        public Документ_отправитель_Тип Sender {get; set;}

        /// <summary>
        /// Контроль видимости поля: отправитель
        /// </summary>
        public bool ShouldSerializeSender()
        {
            // Nothing sets Sender in this builder, so the sender element does not appear.
            return Sender != null;
        }

        /// <summary>
        /// содержание
        /// </summary>
        [XmlElement]
        public string Содержание { get; set; }

        /// <summary>
        /// Идентификатор
        /// </summary>
        [XmlElement]
        public Guid Идентификатор { get; set; }
    }
}
