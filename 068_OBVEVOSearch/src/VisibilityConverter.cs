/*
 * Two WPF value converters between bool and Visibility, one direct and one inverted, for bindings
 * that show or hide elements.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace OBVEVO.Search
{
    [ValueConversion(typeof(bool), typeof(Visibility))]

    public class VisibilityConverter : IValueConverter
    {

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null becomes Collapsed; a non-null value that is not a bool makes the cast throw.
            if (value == null) return Visibility.Collapsed;
            return (bool)value ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null) return false;
            return (Visibility)value == Visibility.Visible;
        }

    }

    [ValueConversion(typeof(bool), typeof(Visibility))]

    public class InverseVisibilityConverter : IValueConverter
    {

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null) return Visibility.Collapsed;
            // The inverse converter also collapses on null, so a null source hides the element in
            // both converters.
            return (bool)value ? Visibility.Collapsed : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null) return false;
            // Returns true for Collapsed or Hidden and false for Visible or null.
            return (Visibility)value != Visibility.Visible;
        }

    }
}
