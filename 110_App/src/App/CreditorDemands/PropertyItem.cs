/*
 * XML-mapped record for one property object. It carries group and subgroup placement, three
 * decimal valuations, and sold, pledged and excluded flags. Each serialized property gets a
 * Cyrillic element name.
 */
using System;
using System.Xml.Serialization;

namespace App.CreditorDemands
{
	public class PropertyItem
	{
		[XmlElement("Идентификатор_Объекта")]
		public Guid ObjectId { get; set; }

		[XmlElement("Идентификатор_Группы")]
		public Guid GroupId { get; set; }

		[XmlElement("Наименование_Группы")]
		public string GroupName { get; set; }

		[XmlElement("Порядок_Группы")]
		public int GroupOrder { get; set; }

		[XmlElement("Номер_Объекта")]
		public int ObjectNumber { get; set; }

		[XmlElement("Идентификатор_Подгруппы")]
		public int SubgroupId { get; set; }

		[XmlElement("Наименование_Подгруппы")]
		public string SubgroupName { get; set; }

		[XmlElement("Наименование")]
		public string Name { get; set; }

		[XmlElement("Стоимость_АУ")]
		public decimal ManagerValue { get; set; }

		/// <summary>
		/// XmlIgnore keeps this text counterpart of ManagerValue out of the XML, and nothing here
		/// keeps the two in step.
		/// </summary>
		[XmlIgnore]
		public string ManagerValueText { get; set; }

		[XmlElement("Стоимость_Оценщик")]
		public decimal AppraiserValue { get; set; }

		[XmlIgnore]
		public string AppraiserValueText { get; set; }

		[XmlElement("Стоимость_Продажи")]
		public decimal SaleValue { get; set; }

		[XmlElement("Продан")]
		public bool IsSold { get; set; }

		[XmlElement("В_Залоге")]
		public bool IsPledged { get; set; }

		[XmlElement("Исключен")]
		public bool IsExcluded { get; set; }

		[XmlElement("Наименование_Валюты")]
		public string CurrencyName { get; set; }

		/// <summary>
		/// Not serialized, so a mark is lost after an XML round trip.
		/// </summary>
		[XmlIgnore]
		public bool IsMarked { get; set; }
	}
}
