/*
 * One-way WPF converter that turns a ViewFlags change mask into Russian display text; ConvertBack
 * throws.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;
using Accounts;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Converters
{
    /// <summary>
    /// Конвертер типа изменения
    /// </summary>
    [ValueConversion(typeof(ViewFlags), typeof(string))]
    public class ChangesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // value must be a boxed ViewFlags; anything else makes the cast throw.
            var param = (ViewFlags)value;
            // Invalid marks an added record and is tested before the bit checks.
            if (param == ViewFlags.Invalid)
            {
                return "Добавление информации об ИП";
            }

            if (param == 0)
            {
                return "Отсутствуют изменения в реквизитах ИП";
            }

            // Each set bit among Visible, Enabled and Selected adds one phrase, so Visible plus
            // Enabled gives two phrases joined by a comma. Other bits add nothing.
            var res = new List<string>();
            if (param.HasFlag(ViewFlags.Visible))
            {
                res.Add("номер или дата ИП");
            }

            if (param.HasFlag(ViewFlags.Enabled))
            {
                res.Add("основание");
            }

            if (param.HasFlag(ViewFlags.Selected))
            {
                res.Add("кнопка");
            }

            return string.Format("Обновление информации об ИП: {0}", string.Join(", ", res));
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
