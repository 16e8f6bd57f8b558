/*
 * Formats DateTime arguments with StringUtil.FormatDate when used as a custom formatter, for
 * example string.Format with Instance as the provider. Null becomes an empty string.
 */
using System;

namespace OBVEVO.Common.CS
{
    public class DateFormatProvider : IFormatProvider, ICustomFormatter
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
            if ((argToBeFormatted is IFormattable) && (argToBeFormatted is DateTime))
            {
                var date = (DateTime)argToBeFormatted;
                // DateTime.MinValue means no date and prints as an empty string instead of a
                // formatted minimum date.
                return date == DateTime.MinValue ? string.Empty : StringUtil.FormatDate(date);
            }
            else
                return argToBeFormatted == null ? string.Empty : argToBeFormatted.ToString();
        }

        public static DateFormatProvider Instance = new DateFormatProvider();
    }
}
