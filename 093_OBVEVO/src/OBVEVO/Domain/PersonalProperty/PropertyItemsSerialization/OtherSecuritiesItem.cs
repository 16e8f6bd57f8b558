/*
 * Describes a bond or bill of exchange held as personal property, with JSON-mapped issuer, nominal
 * value and total count, and builds its one-line report text. GetReportString appends Name, then
 * issuer, nominal value in roubles, total count and Description, in that order. It adds each part
 * only when non-empty, so missing fields leave no gaps or stray separators.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    public class OtherSecuritiesItem : PersonalPropertySale, IReportable
    {
		public const string TYPE_OF_VALUABLE_PAPER_BOND = "облигации";
		public const string TYPE_OF_VALUABLE_PAPER_BILL_OF_EXCHANGE = "векселя";

		/// <summary>
		/// Общее количество/колич,	
		/// </summary>
		[JsonProperty("total")]
		public string Total { get; set; }

		/// <summary>
		/// Лицо, выпустившее ценную бумагу“	
		/// </summary>
		[JsonProperty("person_released_security")]
		public string PersonReleasedSecurity { get; set; }

		/// <summary>
		/// Номинальная величина обязательства	
		/// </summary>
		[JsonProperty("nominal")]
		public string Nominal { get; set; }

		/// <summary>
		/// Each optional part opens with a lowercase label after ", " when text already precedes
		/// it, or with a capitalized label when it comes first. For example, with an empty Name and
		/// only Total "10", the result is "Общее количество 10".
		/// </summary>
		public string GetReportString()
		{
			var _Builder = new StringBuilder();
			_Builder.Append(this.Name);
			if (!string.IsNullOrEmpty(this.PersonReleasedSecurity))
			{

				if (_Builder.Length > 0)
					_Builder.Append(", лицо, выпустившее ценную бумагу: " + this.PersonReleasedSecurity);
				else
					_Builder.Append("Лицо, выпустившее ценную бумагу: " + this.PersonReleasedSecurity);
			}
			if (!string.IsNullOrEmpty(this.Nominal))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", номинальная величина обязательства: ");
				else
					_Builder.Append("Номинальная величина обязательства: ");
				// The rouble suffix is appended after either label form, so the value always reads
				// as an amount in roubles.
				_Builder.Append(this.Nominal + " руб.");
			}
			if (!string.IsNullOrEmpty(this.Total))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", общее количество " + this.Total);
				else
					_Builder.Append("Общее количество " + this.Total);
			}
			if (!string.IsNullOrEmpty(this.Description))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", " + this.Description);
				else
					_Builder.Append(this.Description);
			}
			return _Builder.ToString();
		}
	}
}
