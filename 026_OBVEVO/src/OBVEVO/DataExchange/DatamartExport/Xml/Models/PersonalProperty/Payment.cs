/*
 * Holds one payout's date and amount. Attributes on the properties fix the same Russian element
 * names for both the JSON and XML serializers. The backing fields are hidden from the debugger, so
 * only the serialized properties show.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml.Models.PersonalProperty
{
	using System;
	using System.Diagnostics;
	using System.Xml.Serialization;

	using Newtonsoft.Json;

	[Serializable()]
	public class Payment
	{
		#region Public Fields

		[JsonProperty("Дата_Выплаты")]
		[XmlElement("Дата_Выплаты")]
		public DateTime Date
		{
			get
			{
				return date;
			}
			set
			{
				date = value;
			}
		}

		[JsonProperty("Сумма_Выплаты")]
		[XmlElement("Сумма_Выплаты")]
		public decimal Amount
		{
			get
			{
				return amount;
			}
			set
			{
				amount = value;
			}
		}

		#endregion Public Fields

		#region Private Fields

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private DateTime date;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private decimal amount;
		#endregion Private Fields
	}
}
