using System;

namespace OBVEVO.Common.CS
{
    /// <summary>
    /// Formatter for composite formatting of money columns (format "C"): a number prints with
    /// thousands groups and two decimals, as CurrencyFormat.CUR_FORMAT writes sums.
    /// </summary>
    public class MoneyFormatProvider : IFormatProvider, ICustomFormatter
    {
        public object GetFormat(Type argType)
        {
            if (argType == typeof(ICustomFormatter))
                return this;
            else
                return null;
        }

        public string Format(string formatString, Object argToBeFormatted, IFormatProvider provider)
        {
            if (argToBeFormatted is IFormattable && !(argToBeFormatted is DateTime))
                return String.Format(CurrencyFormat.CUR_FORMAT, argToBeFormatted);
            else
                return argToBeFormatted == null ? string.Empty : argToBeFormatted.ToString();
        }

        public static MoneyFormatProvider Instance = new MoneyFormatProvider();
    }
}
