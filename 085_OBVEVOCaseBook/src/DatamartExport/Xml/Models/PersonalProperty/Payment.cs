/*
 * Payment record with a date and an amount, serialized under the Russian element names given for
 * both JSON and XML.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.CaseBook.DatamartExport.Xml.Models.PersonalProperty
{
	[Serializable]
	public class Payment
	{
		[JsonProperty("Дата_Выплаты")]
		[System.Xml.Serialization.XmlElement("Дата_Выплаты")]
		public DateTime Date { get; set; }

		[JsonProperty("Сумма_Выплаты")]
		[System.Xml.Serialization.XmlElement("Сумма_Выплаты")]
		public decimal Amount { get; set; }
	}
}
