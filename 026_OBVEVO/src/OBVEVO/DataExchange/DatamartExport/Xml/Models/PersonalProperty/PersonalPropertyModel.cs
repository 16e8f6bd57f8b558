/*
 * Holds one personal-property item for XML export. Each serialized property is bound by XmlElement
 * to a fixed Cyrillic element name. Renaming a C# property therefore leaves the output unchanged,
 * but editing an attribute string changes the element name written to the XML. The two Formatted
 * strings and IsCustomGroup carry XmlIgnore, so XmlSerializer never writes them.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.DatamartExport.Xml.Models.PersonalProperty
{
    public class PersonalPropertyModel
    {
        [XmlElement("Идентификатор_Объекта")]
        public Guid Id { get; set; }

        [XmlElement("Идентификатор_Группы")]
        public Guid GroupId { get; set; }

        [XmlElement("Наименование_Группы")]
        public string GroupName { get; set; }

        [XmlElement("Порядок_Группы")]
        public int GroupReportNumber { get; set; }

        [XmlElement("Номер_Объекта")]
        public int ItemNumber { get; set; }

        [XmlElement("Идентификатор_Подгруппы")]
        public int GroupSubType { get; set; }

        [XmlElement("Наименование_Подгруппы")]
        public string GroupSubTypeName { get; set; }

        [XmlElement("Наименование")]
        public string Title { get; set; }

        [XmlElement("Стоимость_АУ")]
        public decimal PriceByManager { get; set; }

        /// <summary>
        /// Only the decimal PriceByManager is serialized. Nothing in this class keeps this string
        /// in step with that value.
        /// </summary>
        [XmlIgnore]
        public string PriceByManagerFormatted { get; set; }

        [XmlElement("Стоимость_Оценщик")]
        public decimal PriceByAppraiser { get; set; }

        [XmlIgnore]
        public string PriceByAppraiserFormatted { get; set; }

        [XmlElement("Стоимость_Продажи")]
        public decimal PriceSold { get; set; }

        [XmlElement("Продан")]
        public bool IsSold { get; set; }

        [XmlElement("В_Залоге")]
        public bool IsOnDeposite { get; set; }

        [XmlElement("Исключен")]
        public bool IsExcluded { get; set; }

        [XmlElement("Наименование_Валюты")]
        public string CurrencyTitle { get; set; }

        /// <summary>
        /// Ignored by XmlSerializer, so it never appears in the exported XML.
        /// </summary>
        [XmlIgnore]
        public bool IsCustomGroup { get; set; }
    }
}
