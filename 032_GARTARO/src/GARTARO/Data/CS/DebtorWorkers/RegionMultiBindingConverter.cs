/*
 * Multi-binding converter whose result is the second bound value, with the first ignored.
 * Converting back sends that same single value to both bound sources.
 */
using System;
using System.Globalization;
using System.Windows.Data;
namespace GARTARO.Data.CS.DebtorWorkers
{
    public class RegionMultiBindingConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            values[0] = values[1];
            return values[1];
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return new object[] { value, value };
        }
    }
}
