using Newtonsoft.Json;
using System.Xml.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Счет.
    /// </summary>
    public class Счет
    {
        /// <summary>
        /// Наименование банка.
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
        /// Тип и номер счета.
        /// </summary>
        [JsonProperty(PropertyName = "Тип_и_номер_счета")]
        [XmlElement("Тип_и_номер_счета")]
        public string Тип_и_номер_счета { get; set; }

        /// <summary>
        /// Остаток на счете.
        /// </summary>
        [JsonProperty(PropertyName = "Остаток_на_счете")]
        [XmlElement("Остаток_на_счете")]
        public string Остаток_на_счете { get; set; }

        /// <summary>
        /// Дата открытия счета.
        /// </summary>
        [JsonProperty(PropertyName = "Дата_открытия_счета")]
        [XmlElement("Дата_открытия_счета")]
        public string Дата_открытия_счета { get; set; }

        /// <summary>
        /// Дата закрытия блокировки счета.
        /// </summary>
        [JsonProperty(PropertyName = "Дата_закрытия_блокировки_счета")]
        [XmlElement("Дата_закрытия_блокировки_счета")]
        public string Дата_закрытия_блокировки_счета { get; set; }

        /// <summary>
        /// Действия по счету.
        /// </summary>
        [JsonProperty(PropertyName = "Действия_по_счету")]
        [XmlElement("Действия_по_счету")]
        public string Действия_по_счету { get; set; }

        /// <summary>
        /// Результат действий.
        /// </summary>
        [JsonProperty(PropertyName = "Результат_действий")]
        [XmlElement("Результат_действий")]
        public string Результат_действий { get; set; }

        /// <summary>
        /// Признак основного счета.
        /// </summary>
        [JsonIgnore]
        [XmlIgnore]
        public bool Признак_основного_счёта { get; set; }
    }
}
