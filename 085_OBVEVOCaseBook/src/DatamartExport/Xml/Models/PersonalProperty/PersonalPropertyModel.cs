/*
 * Holds one personal-property item as it is written to XML. Each serialized property is bound by
 * [XmlElement] to a Cyrillic element name, while the C# names stay English. The Guids, prices and
 * flags are value types, so they are always emitted: an unset price appears as 0 and an unset flag
 * as false.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml.Models.PersonalProperty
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
		/// Marked [XmlIgnore], so this display string lives only on the object and never reaches
		/// the XML. The numeric PriceByManager above is what gets exported.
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

		[XmlIgnore]
		public bool IsCustomGroup { get; set; }
	}
}
