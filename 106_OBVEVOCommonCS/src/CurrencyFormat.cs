/*
 * Turns amounts into strings with digit grouping and two decimals, or three under IsThousand. The
 * string overload parses its input and hands off to the double overload, which may divide and
 * truncate the value before formatting.
 */
using System;

namespace OBVEVO.Common.CS
{
	public static class CurrencyFormat
	{
		public const string CUR_FORMAT			= "{0:#,0.00}";
		public const string CUR_THOUSAND_FORMAT = "{0:#,0.000}";

		[Flags]
		public enum CurrencyParams
		{
			none = 0,
			IsThousand = 1,
			WithoutRounding=2,
			NeedDivide =4
		}

		public static string GetCurFormat(bool isThousand = false)
		{
			if (!isThousand) return CUR_FORMAT;
			return CUR_THOUSAND_FORMAT;
		}
		public static string GetString(string strSum, CurrencyParams curParams = CurrencyParams.none)
		{
			double d = 0;
			// Dots become commas before parsing; if parsing fails, d stays 0 and zero is
			// formatted.
			double.TryParse(strSum.Replace('.', ','), out d);
			return GetString(d, curParams);
		}

		public static string GetString(double sum, CurrencyParams curParams = CurrencyParams.none)
		{
			Boolean isThousand = curParams.HasFlag(CurrencyParams.IsThousand);
			var curFormat = GetCurFormat(isThousand);
			if (curParams.HasFlag(CurrencyParams.NeedDivide))
			{
				sum = isThousand ? sum / 1000 : sum;
			}
			if (curParams.HasFlag(CurrencyParams.WithoutRounding))
			{
				var divider = isThousand ? 1000 : 100;
				// Truncates toward zero rather than rounding: 12.349 with divider 100 gives
				// Floor(1234.9)/100 = 12.34, and -12.349 gives -12.34 because the sign is put back
				// afterwards.
				sum = Math.Sign(sum) * (double)(Math.Floor((decimal)Math.Abs(sum) * divider) / divider);
			}
			return String.Format(curFormat, sum);

		}
	}
}
