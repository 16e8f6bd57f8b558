using Newtonsoft.Json;
using System.Xml.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Карта.
    /// </summary>
    public class Карта
    {
        /// <summary>
        /// Реквизиты банка.
        /// </summary>
        [JsonProperty(PropertyName = "Наименование_банка")]
        [XmlElement("Наименование_банка")]
        public string Наименование_банка { get; set; }

        /// <summary>
        /// Адрес банка.
        /// </summary>
        [JsonProperty(PropertyName = "Адрес_банка")]
        [XmlElement("Адрес_банка")]
        public string Адрес_банка { get; set; }

        /// <summary>
        /// Номер карты.
        /// </summary>
        [JsonProperty(PropertyName = "Номер_карты")]
        [XmlElement("Номер_карты")]
        public string Номер_карты { get; set; }

        /// <summary>
        /// Срок действия.
        /// </summary>
        [JsonProperty(PropertyName = "Срок_действия")]
        [XmlElement("Срок_действия")]
        public string Срок_действия { get; set; }

        /// <summary>
        /// Действие по карте.
        /// </summary>
        [JsonProperty(PropertyName = "Действия_по_карте")]
        [XmlElement("Действия_по_карте")]
        public string Действия_по_карте { get; set; }

        /// <summary>
        /// Результат действий.
        /// </summary>
        [JsonProperty(PropertyName = "Результат_действий")]
        [XmlElement("Результат_действий")]
        public string Результат_действий { get; set; }
    }
}
