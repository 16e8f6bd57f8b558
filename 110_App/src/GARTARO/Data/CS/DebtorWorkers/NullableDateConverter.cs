using System;
using System.Globalization;
using System.Windows.Data;

namespace GARTARO.Data.CS.DebtorWorkers;

/// <summary>
/// Позволяет конвертировать пустую дату.
/// </summary>
public class NullableDateConverter : IValueConverter
{
    /// <summary>
    /// Конвертирует значение и позволяет на конверсию пустых дат.
    /// </summary>
    /// <param name="value">Значение.</param>
    /// <param name="targetType">Тип конвертируемых данных.</param>
    /// <param name="parameter">Параметры биндинга.</param>
    /// <param name="culture">Культура.</param>
    /// <returns>Конвертированное значение.</returns>
    public object Convert(
        object value, 
        Type targetType, 
        object parameter, 
        CultureInfo culture)
    {
        // A non-DateTime value becomes null here and is returned as null.
        var dateValue = value as DateTime?;
        // DateTime.MinValue is treated as no date, so an unset date shows as an empty picker.
        if (value == null || dateValue == DateTime.MinValue)
        {
            return null;
        }

        return dateValue;
    }

    /// <summary>
    /// Конвертирует значение обратно и позволяет на конверсию пустых дат.
    /// </summary>
    /// <param name="value">Значение.</param>
    /// <param name="targetType">Тип конвертируемых данных.</param>
    /// <param name="parameter">Параметры биндинга.</param>
    /// <param name="culture">Культура.</param>
    /// <returns>Конвертированное значение.</returns>
    public object ConvertBack(
        object value, 
        Type targetType, 
        object parameter, 
        CultureInfo culture)
    {
        // Anything that is not a DateTime, such as a cleared picker, goes back as null.
        return value as DateTime?;
    }
}
