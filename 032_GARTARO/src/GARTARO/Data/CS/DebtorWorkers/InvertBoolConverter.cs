/*
 * Negates a bool in both directions of a binding, so a control property follows the opposite of a
 * bound flag. The value is cast directly, so it must be a bool.
 */
using System;
using System.Windows.Data;
using System.Globalization;
using System.Windows.Controls;
namespace GARTARO.Data.CS.DebtorWorkers
{
    [ValueConversion(typeof(bool), typeof(bool))]
    class InvertBoolConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return !(bool)value;
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return !(bool)value;
        }
    }
}
