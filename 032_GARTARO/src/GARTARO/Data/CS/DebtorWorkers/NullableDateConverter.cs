/*
 * Makes both null and DateTime.MinValue reach the target as null, which leaves a date control
 * blank for an unset value. Converting back yields the value as DateTime?, or null when it is not
 * a date.
 */
using System;
using System.Windows.Data;

namespace GARTARO.Data.CS.DebtorWorkers
{
    public class NullableDateConverter : IValueConverter
    {
        public object Convert(object value, Type targetType,
object parameter, System.Globalization.CultureInfo culture)
        {
            DateTime? date = value as DateTime?;
            return (value == null || date == DateTime.MinValue) ? null : date;
        }

        public object ConvertBack(object value, Type targetType,
           object parameter, System.Globalization.CultureInfo culture)
        {
            return value as DateTime?;
        }
    }
}
