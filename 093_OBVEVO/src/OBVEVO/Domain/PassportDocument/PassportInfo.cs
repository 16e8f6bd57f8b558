namespace OBVEVO.Domain.PassportDocument
{
	using Newtonsoft.Json;
	using OBVEVO.Domain.Converters.JsonConverters;
	using System;
	using System.Text;

	/// <summary>
	/// Информация о паспорте
	/// </summary>
	public class PassportInfo
	{
		/// <summary>
		/// Серия
		/// </summary>
		[JsonProperty("serial")]
		public string Serial { get; set; } = string.Empty;

		/// <summary>
		/// Номер
		/// </summary>
		[JsonProperty("number")]
		public string Number { get; set; } = string.Empty;

		/// <summary>
		/// Код подразделения
		/// </summary>
		[JsonProperty("givenCode")]
		public string GivenCode { get; set; } = string.Empty;

		/// <summary>
		/// Кем выдан
		/// </summary>
		[JsonProperty("givenBy")]
		public string GivenBy { get; set; } = string.Empty;

		/// <summary>
		/// Дата выдачи
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		[JsonProperty("givenDate")]
		public DateTime? GivenDate { get; set; }

		/// <summary>
		/// Дата рождения
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		[JsonProperty("birthDate")]
		public DateTime? BirthDate { get; set; }

		/// <summary>
		/// Место рождения
		/// </summary>
		[JsonProperty("birthPlace")]
		public string BirthPlace { get; set; } = string.Empty;

		/// <summary>
		/// Признак того, что данный паспорт управляющего
		/// </summary>
		[JsonIgnore]
		public bool ManagerPassport { get; set; } = false;

		#region переопределение функционала класса

		/// <summary>
		/// Строковое представление объекта
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// Manager passports use the separate history layout, which also includes birth date
			// and place; the fields below are ignored for them.
			if (ManagerPassport)
			{
				return PassportHistoryFormat();
			}
			var item = string.Empty;
			// ToShortDateString follows the current culture, so the date text changes with the
			// thread culture.
			var date = GivenDate.HasValue ? GivenDate.Value.ToShortDateString() : string.Empty;

			if (!string.IsNullOrEmpty(this.Serial))
				item = $"серия {Serial}";
			if (!string.IsNullOrEmpty(Number))
			{
				if (!string.IsNullOrEmpty(item))
				{
					item += ", ";
				}
				item += $"номер {this.Number}";

			}
			// The separator is added once before the issuer and date block, so "выдан X
			// 01.02.2010" stays as one phrase after the series and number.
			if (!string.IsNullOrEmpty(GivenBy) || !string.IsNullOrEmpty(date))
			{
				if (!string.IsNullOrEmpty(item))
				{
					item += ", ";
				}
			}
			if (!string.IsNullOrEmpty(GivenBy))
			{
				item += $"выдан {GivenBy}";
			}
			if (!string.IsNullOrEmpty(date))
			{
				// With no issuer, the date follows the comma directly without the "выдан" prefix,
				// as in "номер 123456, 01.02.2010".
				if (!string.IsNullOrEmpty(GivenBy))
				{
					item += " ";

				}
				item += date;
			}
			if (!string.IsNullOrEmpty(GivenCode))
			{
				if (!string.IsNullOrEmpty(item))
				{
					item += ", ";
				}
				item += $"код подразделения {GivenCode}";

			}

			// Returns an empty string when every field is empty; it never returns null.
			return item;
		}

		#endregion

		#region Вспомогательные методы

		/// <summary>
		/// Сформировать строковое представление данных паспорта для анкет из Истории
		/// </summary>
		/// <returns></returns>
		private string PassportHistoryFormat()
		{
			StringBuilder sb = new StringBuilder();

			// дата и место рождения
			var birthDate = this.BirthDate?.ToShortDateString() ?? string.Empty;
			// Birth date and place are joined with a comma when both exist; when the date is
			// missing, the place alone is used.
			if (!string.IsNullOrEmpty(birthDate) && !string.IsNullOrEmpty(BirthPlace))
				birthDate += ", " + this.BirthPlace;
			if (string.IsNullOrEmpty(birthDate))
				birthDate = this.BirthPlace;
			// вносим данные в строку (если не пустые)
			if (!string.IsNullOrEmpty(birthDate))
			{
				// Appended directly because it is always first and sb is still empty here.
				sb.Append("дата и место рождения: " + birthDate);
			}

			// серия, номер паспорта
			var series = this.Serial;
			// Series and number are joined with a space, as in "1234 567890"; either one alone is
			// used if the other is empty.
			if (!string.IsNullOrEmpty(series) && !string.IsNullOrEmpty(this.Number))
				series += " " + this.Number;
			if (string.IsNullOrEmpty(series))
				series = this.Number;
			// вносим данные в строку (если не пустые)
			if (!string.IsNullOrEmpty(series))
			{
				WriteData(sb, "паспорт " + series);
			}

			// кем выдан и дата выдачи паспорта
			string givenBy = this.GivenBy;
			string givenDate = this.GivenDate?.ToShortDateString() ?? string.Empty;
			// Issuer and date are joined with a comma when both exist; with no issuer, the date
			// alone is used. An issuer with no date is kept as it is.
			if (!string.IsNullOrEmpty(givenBy) && !string.IsNullOrEmpty(givenDate))
				givenBy = this.GivenBy + ", " + givenDate;
			if (string.IsNullOrEmpty(givenBy))
				givenBy = givenDate;
			// вносим данные в строку (если не пустые)
			if (!string.IsNullOrEmpty(givenBy))
			{
				WriteData(sb, "выдан " + givenBy);
			}

			// код подразделения
			if (!string.IsNullOrEmpty(GivenCode))
			{
				WriteData(sb, $"код подразделения {GivenCode}");
			}

			return sb.ToString();
		}

		/// <summary>
		/// Добавление данных в строку через запятую
		/// </summary>
		/// <param name="sb">результирующая строка</param>
		/// <param name="data">данные</param>
		private static void WriteData(StringBuilder sb,  string data)
		{
			// Empty parts are skipped, so no stray separators appear.
			if (string.IsNullOrEmpty(data))
				return;

			if (sb.Length > 0)
				sb.Append(", ");

			sb.Append(data);
			return;
		}

		#endregion
	}
}
