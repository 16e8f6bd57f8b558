/*
 * Describes one debtor's bank card: bank, address, number, validity, actions taken and their
 * results as strings, plus a status of type CardStatus and a nullable date of the last status
 * change. The six string properties carry JsonProperty and XmlElement names that match their own
 * names, so JSON and XML keys stay fixed even if a C# property is renamed. The last two properties
 * use each serializer's default naming.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using System;
using System.Xml.Serialization;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Карта должника
    /// </summary>
    public class Карта
    {
        /// <summary>
        /// Наименование_банка_карты
        /// </summary>
        [JsonProperty("Наименование_банка")]
        [XmlElement(ElementName = "Наименование_банка")]
        public string Наименование_банка { get => _Наименование_банка; set => _Наименование_банка = value; }
        /// <summary>
        /// Private storage behind the public property. XmlSerializer, and Json.NET by default, skip
        /// non-public members, so the value is written once, under the attributed name.
        /// </summary>
        private string _Наименование_банка { get; set; }

        /// <summary>
        /// Адрес_банка_карты
        /// </summary>
        [JsonProperty("Адрес_банка")]
        [XmlElement(ElementName = "Адрес_банка")]
        public string Адрес_банка { get => _Адрес_банка; set => _Адрес_банка = value; }
        private string _Адрес_банка { get; set; }

        /// <summary>
        /// Номер_карты
        /// </summary>
        [JsonProperty("Номер_карты")]
        [XmlElement(ElementName = "Номер_карты")]
        public string Номер_карты { get => _Номер_карты; set => _Номер_карты = value; }
        private string _Номер_карты { get; set; }

        /// <summary>
        /// Срок_действия_карты
        /// </summary>
        [JsonProperty("Срок_действия")]
        [XmlElement(ElementName = "Срок_действия")]
        public string Срок_действия { get => _Срок_действия; set => _Срок_действия = value; }
        /// <summary>
        /// Validity is a string, so any format is accepted, and nothing here compares it with a
        /// date.
        /// </summary>
        private string _Срок_действия { get; set; }

        /// <summary>
        /// Действия_по_карте
        /// </summary>
        [JsonProperty("Действия_по_карте")]
        [XmlElement(ElementName = "Действия_по_карте")]
        public string Действия_по_карте { get => _Действия_по_карте; set => _Действия_по_карте = value; }
        private string _Действия_по_карте { get; set; }

        /// <summary>
        /// Результат_действия_по_карте
        /// </summary>
        [JsonProperty("Результат_действий")]
        [XmlElement(ElementName = "Результат_действий")]
        public string Результат_действий { get => _Результат_действий; set => _Результат_действий = value; }
        private string _Результат_действий { get; set; }


        /// <summary>
        /// Состояние_карты
        /// </summary>
        public CardStatus Состояние_карты { get => _Состояние_карты; set => _Состояние_карты = value; }
        /// <summary>
        /// Backing store for Состояние_карты. That property has no JsonProperty or XmlElement, so
        /// both serializers name it after the property itself.
        /// </summary>
        private CardStatus _Состояние_карты { get; set; }

        /// <summary>
        /// Дата_изменения_статуса_карты
        /// </summary>
        public DateTime? Дата_изменения_статуса_карты { get => _Дата_изменения_статуса_карты; set => _Дата_изменения_статуса_карты = value; }
        /// <summary>
        /// Null means no status change date is recorded, and nothing here keeps it in step with
        /// Состояние_карты.
        /// </summary>
        private DateTime? _Дата_изменения_статуса_карты { get; set; }

    }


}
