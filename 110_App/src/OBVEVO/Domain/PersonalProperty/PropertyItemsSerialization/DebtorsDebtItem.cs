/*
 * Describes a receivable owed to the debtor and renders it as one report line. GetReportString
 * always starts with a fixed heading. It then adds price, debtor name, INN, obligation content and
 * grounds, each only when non-empty, and the description only when IsDescriptionVisible is true. A
 * nested converter writes the receivable status to JSON as a numeric string and reads it back as
 * an int.
 */
using System;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;


namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class DebtorsDebtItem : PersonalPropertySale, IReportable
	{
		[JsonProperty("accounts_receivable_status")]
		[JsonConverter(typeof(AccountsReceivableStatusesJsonConverter))]
		public AccountsReceivableStatuses AccountsReceivableStatus { get; set; }

		[JsonProperty("not_included")]
		public bool NotIncluded { get; set; }
		
		[JsonProperty("inn")]
		public string INN { get; set; }
		
		[JsonProperty("contents_of_obligation")]
		public string ContentOfObligation { get; set; }
		
		[JsonProperty("foundation")]
		public string Foundation { get; set; }
		
		[JsonProperty("object_not_sale")]
		public bool IsCreditorClaimMade { get; set; }
		
		[JsonProperty("object_sale_date_dogovor")]
		public string ObjectSaleDateDogovor { get; set; }

		[JsonProperty("show_description")]
		public bool IsDescriptionVisible { get; set; }

		public string GetReportString()
		{
			var sb = new StringBuilder();
			sb.Append("Дебиторская задолженность");

			var valuePrice = Price;
			if (!String.IsNullOrEmpty(valuePrice))
			{
				// Example: Price "5000" and INN "123" with the other fields empty give
				// "Дебиторская задолженность в размере 5000 руб., ИНН: 123".
				sb.Append(" в размере " + valuePrice + " руб.");
			}

			if (!String.IsNullOrEmpty(Name))
			{
				sb.Append(", дебитор: " + Name);
			}

			if (!String.IsNullOrEmpty(INN))
			{
				sb.Append(", ИНН: " + INN);
			}

			if (!String.IsNullOrEmpty(ContentOfObligation))
			{
				sb.Append(", содержание обязательства: " + ContentOfObligation);
			}

			if (!String.IsNullOrEmpty(Foundation))
			{
				sb.Append(", основание возникновения: " + Foundation);
			}

			if (IsDescriptionVisible && !String.IsNullOrEmpty(Description))
			{
				sb.Append(", " + Description);
			}

			return sb.ToString();
		}
		
		private class AccountsReceivableStatusesJsonConverter : JsonConverter
		{
			public override bool CanConvert(Type objectType)
			{
				return true;
			}

			public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
			{
				// Reads the token as text and parses it; TryParse sets valInt to 0 when parsing
				// fails, so a null or non-numeric value returns 0.
				var value = reader.Value?.ToString();
				var valInt = -1;
				int.TryParse(value, out valInt);
				return valInt;
			}

			public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
			{
				// Unknown and an int of -1 are both written as JSON null; any other status or int
				// is written as its number in string form, so an int 3 becomes "3".
				if (value is AccountsReceivableStatuses status)
				{
					if (status != AccountsReceivableStatuses.Unknown)
					{
						var intValue = (int)status;
						serializer.Serialize(writer, intValue.ToString());
					}
					else
					{
						serializer.Serialize(writer, null);
					}
				}
				else if(value is int)
				{
					var empty = -1;
					var intValue = (int)value;

					if (intValue != empty)
					{
						serializer.Serialize(writer, intValue.ToString());
					}
					else
					{
						serializer.Serialize(writer, null);
					}
				}
				else
				{
					serializer.Serialize(writer, null);
				}

			}
		}

	}
}
