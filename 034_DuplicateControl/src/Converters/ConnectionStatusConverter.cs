/*
 * Converts between ConnectionStatus values and localized display strings for bindings. Both
 * directions delegate to public static helpers that pair each of five statuses with one resource
 * string, so the two mappings have to stay in step. A value outside those pairs throws an
 * ArgumentException.
 */
using DuplicateControl.ViewModels;
using System;
using System.Globalization;
using System.Windows.Data;

namespace DuplicateControl.Converters
{
    [ValueConversion(typeof(ConnectionStatus), typeof(string))]
    public class ConnectionStatusConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value is cast directly, so a binding source of another type throws an invalid
            // cast.
            return ConvertToString((ConnectionStatus)value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A null value maps back to Closed instead of throwing.
            if (value == null)
                return ConnectionStatus.Closed;

            return ConvertToStatus(value.ToString());
        }

        public static string ConvertToString(ConnectionStatus status)
        {
            switch (status)
            {
                case ConnectionStatus.Closed:
                    return Localization.StringResources.GetString58();
                case ConnectionStatus.DbError:
                    return Localization.StringResources.GetString59();
                case ConnectionStatus.DbNewVersion:
                    return Localization.StringResources.GetString60();
                case ConnectionStatus.DbOldVersion:
                    return Localization.StringResources.GetString61();
                case ConnectionStatus.Ok:
                    return Localization.StringResources.GetString62();
                default:
                    // Any status other than the five listed cases ends here with an exception.
                    throw new ArgumentException(Localization.StringResources.GetString63(), Localization.StringResources.GetString64());
            }
        }

        public static ConnectionStatus ConvertToStatus(string status)
        {
            // Matching is exact string equality against the current resources, so other casing or
            // text from another culture finds no status.
            if (status == Localization.StringResources.GetString58())
                return ConnectionStatus.Closed;

            if (status == Localization.StringResources.GetString59())
                return ConnectionStatus.DbError;

            if (status == Localization.StringResources.GetString60())
                return ConnectionStatus.DbNewVersion;

            if (status == Localization.StringResources.GetString61())
                return ConnectionStatus.DbOldVersion;

            if (status == Localization.StringResources.GetString62())
                return ConnectionStatus.Ok;

            throw new ArgumentException(Localization.StringResources.GetString63(), Localization.StringResources.GetString64());
        }
    }
}
