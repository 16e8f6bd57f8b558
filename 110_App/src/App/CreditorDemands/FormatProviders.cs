/*
 * Custom formatters for string.Format that print "no value" arguments as blanks. When
 * DateTimeFormatter.Instance or DecimalFormatter.Instance is passed as the provider, GetFormat
 * returns the formatter itself, and string.Format then sends each argument to its Format method. A
 * MinValue date or a zero decimal becomes an empty string. Other arguments fall back to ToString,
 * with null shown as empty. The format item's own format string is ignored.
 */
using System;
using App.Resources;

namespace App.CreditorDemands;

public class DateTimeFormatter : IFormatProvider, ICustomFormatter
{
    public static DateTimeFormatter Instance = new DateTimeFormatter();

    public object GetFormat(Type formatType)
    {
        if (formatType != typeof(ICustomFormatter))
            return null;

        return this;
    }

    public string Format(string format, object arg, IFormatProvider formatProvider)
    {
        if (arg is IFormattable && arg is DateTime)
        {
            DateTime vДата = (DateTime)arg;
            if (vДата != DateTime.MinValue)
            {
                return ConversionHelper.ToShortDateOrEmpty(vДата);
            }
            return string.Empty;
        }
        return arg == null ? string.Empty : arg.ToString();
    }
}

public class DecimalFormatter : IFormatProvider, ICustomFormatter
{
    public static DecimalFormatter Instance = new DecimalFormatter();

    public object GetFormat(Type formatType)
    {
        if (formatType != typeof(ICustomFormatter))
            return null;
        return this;
    }

    public string Format(string format, object arg, IFormatProvider formatProvider)
    {
        if (arg is IFormattable && arg is Decimal)
        {
            decimal vСумма = (decimal)arg;
            if (vСумма != decimal.Zero)
            {
                // Non-zero amounts always use the fixed format CachedString943.
                return vСумма.ToString(StringTable.CachedString943());
            }
            return string.Empty;
        }
        return arg == null ? string.Empty : arg.ToString();
    }
}
