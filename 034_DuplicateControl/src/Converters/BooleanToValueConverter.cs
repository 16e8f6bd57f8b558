/*
 * Maps a boolean binding value to one of two values given as an object array parameter, the first
 * for true and the second for false, and maps back by comparing against the first.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace DuplicateControl.Converters
{
    public class BooleanToValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            bool val;

            // A value that is not a boolean throws instead of falling back.
            if (value is bool)
                val = (bool)value;
            else
                throw new Exception(Localization.StringResources.GetString56());

            var pars = parameter as object[];

            if (pars != null)
            {
                if (pars.Length != 2)
                    throw new Exception(Localization.StringResources.GetString57());

                return val ? pars[0] : pars[1];
            }

            // Without an array parameter the result is null.
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var val = value;
            
            var pars = parameter as object[];

            if (pars != null)
            {
                if (pars.Length != 2)
                    throw new Exception(Localization.StringResources.GetString57());

                // Both operands are typed object, so this compares references, not contents.
                return val == pars[0];
            }

            return null;
        }
    }
}
