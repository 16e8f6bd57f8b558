using System;
using System.Globalization;
using System.Windows.Data;

namespace GARTARO.Data.CS.DebtorWorkers;

/// <summary>
/// Позволяет работу с bool значениями.
/// </summary>
[ValueConversion(typeof(bool), typeof(bool))]
internal class InvertBoolConverter : IValueConverter
{
    /// <summary>
    /// Конвертирует значение.
    /// </summary>
    /// <param name="value">Конвертируемое значение.</param>
    /// <param name="targetType">Тип конвертируемого значения.</param>
    /// <param name="parameter">Параметр. Не используется.</param>
    /// <param name="culture">Культура. Не используется.</param>
    /// <returns>Конвертированное значение.</returns>
    public object Convert(
        object value,
        Type targetType,
        object parameter,
        CultureInfo culture)
    {
        // The value is unboxed straight to bool; a null or non-bool value throws
        // InvalidCastException.
        return !((bool)value);
    }

    /// <summary>
    /// Конвертирует значение обратно.
    /// </summary>
    /// <param name="value">Конвертируемое значение.</param>
    /// <param name="targetType">Тип конвертируемого значения.</param>
    /// <param name="parameter">Параметр. Не используется.</param>
    /// <param name="culture">Культура. Не используется.</param>
    /// <returns>Конвертированное значение.</returns>
    public object ConvertBack(
        object value,
        Type targetType,
        object parameter,
        CultureInfo culture)
    {
        // Inverting is its own inverse, so ConvertBack is the same operation as Convert.
        return !((bool)value);
    }
}
