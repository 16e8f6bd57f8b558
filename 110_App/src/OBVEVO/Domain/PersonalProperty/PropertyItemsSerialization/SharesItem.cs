/*
 * Describes a debtor's stake in a commercial organization, mapped from JSON with snake_case keys
 * on top of PersonalPropertySale, which supplies the Name, Address and Description read below.
 * FormIncorporation stores a code string, "0" through "7", that GetFormIncorporationText turns
 * into a legal-form title. GetReportString joins the non-empty fields into one line of report
 * text.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using System;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	/// <summary>
	/// Сведения об участии в коммерческих организациях
	/// </summary>
	public class SharesItem : PersonalPropertySale, IReportable
	{
		/// <summary>
		/// Акционерное общество
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_0 = "0";
		/// <summary>
		/// Публичное акционерное общество
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_1 = "1";
		/// <summary>
		/// Общество с ограниченной ответственностью
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_2 = "2";
		/// <summary>
		/// Полное товарищество
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_3 = "3";
		/// <summary>
		/// Товарищество на вере
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_4 = "4";
		/// <summary>
		/// Крестьянское (фермерское) хозяйство
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_5 = "5";
		/// <summary>
		/// Производственный кооператив
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_6 = "6";
		/// <summary>
		/// Хозяйственное партнерство
		/// </summary>
		public const string FORM_INCORPORATION_TYPE_7 = "7";

		/// <summary>
		/// Короткое наименование
		/// </summary>
		[JsonProperty("short_name")]
		public string ShortName { get; set; }

		/// <summary>
		/// Организационно-правовая форма
		/// </summary>
		[JsonProperty("form_incorporation")]
		public string FormIncorporation { get; set; }

		/// <summary>
		/// Количество акций
		/// </summary>
		[JsonProperty("proportion_stock")]
		public string ProportionStock { get; set; }

		/// <summary>
		/// Доля участия
		/// </summary>
		[JsonProperty("proportion_portion")]
		public string ProportionPortion { get; set; }

		/// <summary>
		/// Размер уставного/складочного капитала организации
		/// </summary>
		[JsonProperty("capital_sum")]
		public string CapitalSum { get; set; }

		/// <summary>
		/// Номинальная стоимость
		/// </summary>
		[JsonProperty("proportion_nominal")]
		public string ProportionNominal { get; set; }

		/// <summary>
		/// ИНН
		/// </summary>
		[JsonProperty("inn")]
		public string INN { get; set; }

		/// <summary>
		/// Matches the code against the constants above. Null or any other string returns the empty
		/// string, so callers cannot tell an unknown code from a missing one.
		/// </summary>
		public string GetFormIncorporationText()
		{
			switch (this.FormIncorporation)
			{
				case FORM_INCORPORATION_TYPE_0:
					return "Акционерное общество";

				case FORM_INCORPORATION_TYPE_1:
					return "Публичное акционерное общество";

				case FORM_INCORPORATION_TYPE_2:
					return "Общество с ограниченной ответственностью";

				case FORM_INCORPORATION_TYPE_3:
					return "Полное товарищество";

				case FORM_INCORPORATION_TYPE_4:
					return "Товарищество на вере";

				case FORM_INCORPORATION_TYPE_5:
					return "Крестьянское (фермерское) хозяйство";

				case FORM_INCORPORATION_TYPE_6:
					return "Производственный кооператив";

				case FORM_INCORPORATION_TYPE_7:
					return "Хозяйственное партнерство";

				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// Appends the segments in a fixed order: name, INN, address, capital, share, nominal
		/// value, share count, description. Each segment checks whether the builder is still empty.
		/// If it is, the segment starts with a capitalised label. Otherwise it starts with ", ",
		/// and only the INN, address and capital labels switch to lower case. Empty or null fields
		/// are skipped, and if every field is empty the result is an empty string.
		/// </summary>
		public string GetReportString()
		{
			StringBuilder sb = new StringBuilder();

			// ShortName takes priority. Name is used only when ShortName is null or empty.
			if (!string.IsNullOrEmpty(ShortName))
			{
				sb.Append(ShortName);
			}
			else
			{
				if (!string.IsNullOrEmpty(Name))
				{
					sb.Append(Name);
				}
            }

			if (!string.IsNullOrEmpty(INN))
			{
				if (sb.Length > 0)
				{
					sb.Append(", ИНН: " + INN);
				}
				else
				{
					sb.Append("ИНН: " + INN);
				}
			}
            // Address can be null, so it is checked before FullAddress is read.
            if (Address != null)
            {
                if (!string.IsNullOrEmpty(Address.FullAddress))
                {
                    if (sb.Length > 0)
                    {
                        sb.Append(", адрес: " + Address.FullAddress);
                    }
                    else
                    {
                        sb.Append("Адрес: " + Address.FullAddress);
                    }
                }
            }
			if (!string.IsNullOrEmpty(CapitalSum))
			{
				if (sb.Length > 0)
				{
					sb.Append(", уставный капитал ");
				}
				else
				{
					sb.Append("Уставный капитал ");
				}
				// Commas in CapitalSum become dots, so "10000,50" prints as "10000.50 руб.". With
				// ShortName "Ромашка", INN "123" and no other fields set, the line reads "Ромашка,
				// ИНН: 123, уставный капитал 10000.50 руб.".
				sb.Append(string.Format("{0} руб.", CapitalSum.Replace(",", ".")));
			}
			if (!string.IsNullOrEmpty(ProportionPortion))
			{
				if (sb.Length > 0)
				{
					sb.Append(", Доля участия: " + ProportionPortion);
				}
				else
				{
					sb.Append("Доля участия: " + ProportionPortion);
				}
			}
			if (!string.IsNullOrEmpty(ProportionNominal))
			{
				if (sb.Length > 0)
				{
					sb.Append(", Номинальная стоимость ");
				}
				else
				{
					sb.Append("Номинальная стоимость ");
				}
				// Unlike the capital, the nominal value is printed with its commas unchanged.
				sb.Append(string.Format("{0} руб.", ProportionNominal));
			}
			if (!string.IsNullOrEmpty(ProportionStock))
			{
				if (sb.Length > 0)
				{
					sb.Append(", Количество акций " + ProportionStock);
				}
				else
				{
					sb.Append("Количество акций " + ProportionStock);
				}
			}
			// Description is appended as free text with no label.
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
