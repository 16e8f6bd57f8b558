/*
 * One-way WPF converter that turns a Changes flags value into Russian status text. It gives a
 * fixed message for NeedAdd or None and otherwise lists the changed fields, comma-separated.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;
using GARTARO.Data.CS.CourtContact.CourtSync.Common;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Converters
{
    [ValueConversion(typeof(Changes), typeof(string))]
    public class ChangesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The direct cast expects a boxed Changes value, so a null or any other type throws
            // here instead of falling through.
            var changes = (Changes) value;
            // NeedAdd is tested by equality, so a value combining NeedAdd with other flags falls
            // through to the field list below.
            if (changes == Changes.NeedAdd)
                return "Будет добавлен новый контрагент";

            if (changes == Changes.None)
                return "Изменений нет";

            var changesList = new List<string>();
            if (changes.HasFlag(Changes.Address))
                changesList.Add("адрес");

            if (changes.HasFlag(Changes.Name))
                changesList.Add("наименование");

            if (changes.HasFlag(Changes.INN))
                changesList.Add("ИНН");

            if (changes.HasFlag(Changes.NumberPrefix))
                changesList.Add("префикс номера дела");

            // For example, Address | NumberPrefix yields the address and number-prefix words
            // joined by ", ". Flags other than these four add nothing, which leaves the list
            // empty.
            return $"Изменены поля: {string.Join(", ", changesList)}";
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
