/*
 * Holds passport data for JSON exchange and renders it as one line of Russian text. ToString
 * chooses between two layouts by ManagerPassport, which is JsonIgnore and so must be set in code
 * after deserializing. The general layout lists series, number, issuer with date, and department
 * code. The manager layout first adds birth date and place, then joins its parts through
 * AppendWithComma. Dates print with ToShortDateString, so their format follows the current
 * culture.
 */
using Newtonsoft.Json;
using System;
using System.Text;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.PassportDocument
{
	/// <summary>
	/// Паспортные данные
	/// </summary>
	public class PassportInfo
	{
		/// <summary>
		/// Серия паспорта
		/// </summary>
		[JsonProperty("serial")]
		public string Serial { get; set; } = string.Empty;

		/// <summary>
		/// Номер паспорта
		/// </summary>
		[JsonProperty("number")]
		public string Number { get; set; } = string.Empty;

		/// <summary>
		/// Код подразделения, выдавшего паспорт
		/// </summary>
		[JsonProperty("givenCode")]
		public string GivenCode { get; set; } = string.Empty;

		/// <summary>
		/// Место выдачи паспорта
		/// </summary>
		[JsonProperty("givenBy")]
		public string GivenBy { get; set; } = string.Empty;

		/// <summary>
		/// Дата выдачи паспорта
		/// </summary>
		[JsonProperty("givenDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime? GivenDate { get; set; }

		/// <summary>
		/// Дата рождения
		/// </summary>
		[JsonProperty("birthDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime? BirthDate { get; set; }

		/// <summary>
		/// Место рождения
		/// </summary>
		[JsonProperty("birthPlace")]
		public string BirthPlace { get; set; } = string.Empty;

		/// <summary>
		/// Паспорт управляющего. Флаг используется только при формировании паспорта в строку,
		///	паспортные данные управляющего выводятся в другом формате
		/// </summary>
		[JsonIgnore]
		public bool ManagerPassport { get; set; }

		public override string ToString()
		{
			if (ManagerPassport)
			{
				return GetManagerPassportInfo();
			}

			string info = string.Empty;
			// A null GivenDate becomes an empty string, which makes every date check below skip
			// the date.
			string passDate = GivenDate.HasValue ? GivenDate.Value.ToShortDateString() : string.Empty;

			if (!string.IsNullOrEmpty(Serial))
			{
				info = "серия " + Serial;
			}
			if (!string.IsNullOrEmpty(Number))
			{
				if (!string.IsNullOrEmpty(info))
				{
					info += ", ";
				}
				info += "номер " + Number;
			}

			// One comma goes in before the issuance clause only when something precedes it and an
			// issuer or a date follows. The issuer and date are then joined by a space. For
			// example, Serial "12", Number "34", no issuer, a date and GivenCode "770" give "серия
			// 12, номер 34, <date>, код подразделения 770".
			if (!string.IsNullOrEmpty(GivenBy) || !string.IsNullOrEmpty(passDate))
			{
				if (!string.IsNullOrEmpty(info))
				{
					info += ", ";
				}
			}

			if (!string.IsNullOrEmpty(GivenBy))
			{
				info += "выдан " + GivenBy;
			}
			if (!string.IsNullOrEmpty(passDate))
			{
				if (!string.IsNullOrEmpty(GivenBy))
				{
					info += " ";
				}
				info += passDate;
			}

			if (!string.IsNullOrEmpty(GivenCode))
			{
				if (!string.IsNullOrEmpty(info))
				{
					info += ", ";
				}
				info += "код подразделения " + GivenCode;
			}
			return info;
		}

		/// <summary>
		/// Each clause pairs two optional values. If both are present they are joined, if one is
		/// present it is used alone, and if neither is present the labelled clause is dropped
		/// entirely.
		/// </summary>
		private string GetManagerPassportInfo()
		{
			StringBuilder sb = new StringBuilder();
			string birthDate = BirthDate?.ToShortDateString() ?? string.Empty;
			if (!string.IsNullOrEmpty(birthDate) && !string.IsNullOrEmpty(BirthPlace))
			{
				birthDate += ", " + BirthPlace;
			}
			if (string.IsNullOrEmpty(birthDate))
			{
				birthDate = BirthPlace;
			}
			if (!string.IsNullOrEmpty(birthDate))
			{
				sb.Append("дата и место рождения: " + birthDate);
			}

			// Series and number are joined by a plain space, not by the separate labels the
			// general layout uses.
			string passport = Serial;
			if (!string.IsNullOrEmpty(passport) && !string.IsNullOrEmpty(Number))
			{
				passport += " " + Number;
			}
			if (string.IsNullOrEmpty(passport))
			{
				passport = Number;
			}
			if (!string.IsNullOrEmpty(passport))
			{
				AppendWithComma(sb, "паспорт " + passport);
			}

			string given = GivenBy;
			string givenDate = GivenDate?.ToShortDateString() ?? string.Empty;
			if (!string.IsNullOrEmpty(given) && !string.IsNullOrEmpty(givenDate))
			{
				given += ", " + givenDate;
			}
			if (string.IsNullOrEmpty(given))
			{
				given = givenDate;
			}
			if (!string.IsNullOrEmpty(given))
			{
				AppendWithComma(sb, "выдан " + given);
			}

			if (!string.IsNullOrEmpty(GivenCode))
			{
				AppendWithComma(sb, "код подразделения " + GivenCode);
			}

			return sb.ToString();
		}

		/// <summary>
		/// Empty text is ignored, and ", " is added only when the builder already holds text, so
		/// the first clause has no leading comma.
		/// </summary>
		private static void AppendWithComma(StringBuilder str, string text)
		{
			if (string.IsNullOrEmpty(text))
			{
				return;
			}
			if (str.Length>0)
			{
				str.Append(", ");
			}
			str.Append(text);
		}
	}
}
