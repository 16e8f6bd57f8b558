using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// A participation item: shares or a stake in an organisation. Its report line joins the
    /// non-empty parts with ", ", and only the first part written is capitalised.
    /// </summary>
    public class SharesItem : PersonalPropertySale, IReportable
    {
		public const string FORM_INCORPORATION_TYPE_0 = "0";
		public const string FORM_INCORPORATION_TYPE_1 = "1";
		public const string FORM_INCORPORATION_TYPE_2 = "2";
		public const string FORM_INCORPORATION_TYPE_3 = "3";
		public const string FORM_INCORPORATION_TYPE_4 = "4";
		public const string FORM_INCORPORATION_TYPE_5 = "5";
		public const string FORM_INCORPORATION_TYPE_6 = "6";
		public const string FORM_INCORPORATION_TYPE_7 = "7";

		/// <summary>
		/// Краткое наименование / класс акций, указанных в ЕГРЮЛ
		/// </summary>
		[JsonProperty("short_name")]
		public string ShortName { get; set; }

		/// <summary>
		/// Организационно-правовая форма
		/// АО - Акционерное общество
		/// ПАО - Публичное акционерное общество
		/// ООО - Общество с ограниченной ответственностью
		/// ПТ - Полное товарищество
		/// ТВ - Товарищество на вере
		/// КФХ - Крестьянское (фермерское) хозяйство
		/// ПК - Производственный кооператив
		/// ХП - Хозяйственное партнерство
		/// </summary>
		[JsonProperty("form_incorporation")]
		public string FormIncorporation { get; set; }

		/// <summary>
		/// Доля участия по акциям
		/// Количество акций / доля акции в уставном капитале
		/// </summary>
		[JsonProperty("proportion_stock")]
		public string ProportionStock { get; set; }

		/// <summary>
		///  Доля участия выражается в процентах, поделенных на 100
		///  Для ООО  указывается  размер доли в уставном капитале КФХ c символом /
		/// </summary>
		[JsonProperty("proportion_portion")]
		public string ProportionPortion { get; set; }

		/// <summary>
		/// Уставный капитал
		/// </summary>
		[JsonProperty("capital_sum")]
		public string CapitalSum { get; set; }

		/// <summary>
		///  Номинальная стоимость
		/// </summary>
		[JsonProperty("proportion_nominal")]
		public string ProportionNominal { get; set; }

		/// <summary>
		/// ИНН
		/// </summary>
		[JsonProperty("inn")]
		public string INN { get; set; }

		/// <summary>
		/// Maps the numeric FormIncorporation code to the full legal-form name. Unknown codes give
		/// an empty string.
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

		public string GetReportString()
		{
			var _Builder = new StringBuilder();
			// ShortName takes priority over Name, and only one of them is ever printed. If both
			// are empty the line starts with the next non-empty part.
			if (!string.IsNullOrEmpty(this.ShortName))
				_Builder.Append(this.ShortName);
			else if (!string.IsNullOrEmpty(this.Name))
				_Builder.Append(this.Name);

			if (!string.IsNullOrEmpty(this.INN))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", ИНН: " + this.INN);
				else
					_Builder.Append("ИНН: " + this.INN);
			}

			// Address belongs to the base type and may be null, so it is checked before
			// FullAddress is read.
			if (this.Address != null &&
				!string.IsNullOrEmpty(this.Address.FullAddress))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", адрес: " + this.Address.FullAddress);
				else
					_Builder.Append("Адрес: " + this.Address.FullAddress);
			}

			// Фиксим получившийся с фронтенда косяк
			if (!string.IsNullOrEmpty(this.CapitalSum))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", уставный капитал ");
				else
					_Builder.Append("Уставный капитал ");
				// A comma in the capital sum is printed as a period, so "10000,50" becomes
				// "10000.50 руб.". This happens only in the output; the stored value keeps its
				// comma.
				_Builder.Append(this.CapitalSum.Replace(",", ".") + " руб.");
			}

			if (!string.IsNullOrEmpty(this.ProportionPortion))
			{
				// After a separator these labels stay capitalised, unlike the INN and address
				// labels, so mid-line text reads ", Доля участия: ...".
				if (_Builder.Length > 0)
					_Builder.Append(", Доля участия: " + this.ProportionPortion);
				else
					_Builder.Append("Доля участия: " + this.ProportionPortion);
			}

			if (!string.IsNullOrEmpty(this.ProportionNominal))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", Номинальная стоимость ");
				else
					_Builder.Append("Номинальная стоимость ");
				_Builder.Append(this.ProportionNominal + " руб.");
			}

			if (!string.IsNullOrEmpty(this.ProportionStock))
			{
				if (_Builder.Length > 0)
					_Builder.Append(", Количество акций " + this.ProportionStock);
				else
					_Builder.Append("Количество акций " + this.ProportionStock);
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
