/*
 * Parses numeric cells by trying three decimal separators in turn and passes the first success to
 * ApplyValue; text that fails all three, or is null or empty, leaves the item unchanged.
 */
using System;
using System.Globalization;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Базовый парсер для double.
	/// </summary>
	public abstract class DoubleParser : CellParser
	{
		public DoubleParser(         
			char    id,
			string  name,
			string  type
			) : base (id, name, type)
		{
		}

		protected abstract void ApplyValue(double value, IEconomicItem em);

		public override void ParseToItem(string txt, IEconomicItem em)
		{
            double value;
			bool is_value = TryParse(txt, out value);

			if (!is_value) return;

			ApplyValue(value, em);    
		}

		#region Для работы с парсингом чисел

		public bool TryParse(string s, out double result)
		{
			result = 0;

			if (string.IsNullOrEmpty(s))
			{
				return false;
			}

			NumberStyles ns = NumberStyles.Any;

			// Each whitespace character becomes a plain space so that it matches the space group
			// separator set by GetCulture.
			s = System.Text.RegularExpressions.Regex.Replace( s, @"\s", " " );

			// Comma is tried first, so "1 234,5" gives 1234.5 and "1,234" gives 1.234, while
			// "1234.5" fails here and succeeds on the next try.
			if(double.TryParse(s,ns,GetCulture(","),out result))			
			{
				return true;
			}

			if(double.TryParse(s,ns,GetCulture("."),out result))
			{
				return true;
			}

			if(double.TryParse(s,ns,GetCulture("="),out result))
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Works on a clone, so CurrentCulture itself is not altered.
		/// </summary>
		protected CultureInfo GetCulture(string number_separator)
		{
			CultureInfo ci =
				(CultureInfo)CultureInfo.CurrentCulture.Clone();

			ci.NumberFormat.CurrencyDecimalSeparator = number_separator;
			ci.NumberFormat.NumberDecimalSeparator = number_separator;
			ci.NumberFormat.PercentDecimalSeparator = number_separator;
			ci.NumberFormat.CurrencyGroupSeparator = " ";
			ci.NumberFormat.NumberGroupSeparator = " ";
			ci.NumberFormat.PercentGroupSeparator = " ";

			return ci;
		}
		#endregion

	}
}
