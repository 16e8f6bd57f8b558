/*
 * Serializable payment record holding a date and an amount, mapped to the same Cyrillic element
 * names for both JSON and XML.
 */
using System;
using System.Xml.Serialization;
using Newtonsoft.Json;

namespace App.CreditorDemands
{
	[Serializable]
	public class PaymentItem
	{
		[JsonProperty("Дата_Выплаты")]
		[XmlElement("Дата_Выплаты")]
		public DateTime PaymentDate { get; set; }

		[JsonProperty("Сумма_Выплаты")]
		[XmlElement("Сумма_Выплаты")]
		public decimal PaymentAmount { get; set; }
	}
}
