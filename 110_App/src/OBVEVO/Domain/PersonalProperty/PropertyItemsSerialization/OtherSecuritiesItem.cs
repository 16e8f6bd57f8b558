/*
 * Renders a securities item as one report line with name, issuer, nominal value in roubles, total
 * count and description, in that order. Each optional part is skipped when empty. It takes a
 * capitalised label when nothing precedes it and a comma-led one otherwise.
 */
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class OtherSecuritiesItem : PersonalPropertySale, IReportable
	{
		/// <summary>
		/// Тип ценных бумаг - облигации.
		/// </summary>
		public const string TYPE_OF_VALUABLE_PAPER_BOND = "облигации";

		/// <summary>
		/// Тип ценных бумаг - векселя.
		/// </summary>
		public const string TYPE_OF_VALUABLE_PAPER_BILL_OF_EXCHANGE = "векселя";

		[JsonProperty("total")]
		public string Total { get; set; }
		
		[JsonProperty("person_released_security")]
		public string PersonReleasedSecurity { get; set; }
		
		[JsonProperty("nominal")]
		public string Nominal { get; set; }

		public string GetReportString()
		{
			var sb = new StringBuilder();

			// A null Name appends nothing, so the later sb.Length checks decide the label form.
			// Example: empty Name, Nominal "1000" and Total "10" give "Номинальная величина
			// обязательства: 1000 руб., общее количество 10".
			sb.Append(Name);

			if (!string.IsNullOrEmpty(PersonReleasedSecurity))
			{
				if (sb.Length > 0)
				{
					sb.Append(", лицо, выпустившее ценную бумагу: " + PersonReleasedSecurity);
				}
				else
				{
					sb.Append("Лицо, выпустившее ценную бумагу: " + PersonReleasedSecurity);
				}
			}

			if (!string.IsNullOrEmpty(Nominal))
			{
				if (sb.Length > 0)
				{
					sb.Append(", номинальная величина обязательства: ");
				}
				else
				{
					sb.Append("Номинальная величина обязательства: ");
				}
				sb.Append(Nominal + " руб.");
			}

			if (!string.IsNullOrEmpty(Total))
			{
				if (sb.Length > 0)
				{
					sb.Append(", общее количество " + Total);
				}
				else
				{
					sb.Append("Общее количество " + Total);
				}
			}
			
			if (!string.IsNullOrEmpty(Description))
			{
				if (sb.Length > 0)
				{
					sb.Append(", " + Description);
				}
				else
				{
					sb.Append(Description);
				}
			}

			return sb.ToString();
		}
	}
}
