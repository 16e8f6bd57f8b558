using System;
using System.Globalization;
using System.Windows.Data;

namespace GARTARO.Data.CS.DebtorWorkers;

/// <summary>
/// Конвертер, для биндинга по типу и индексу.
/// </summary>
public class RegionMultiBindingConverter : IMultiValueConverter
{
    /// <summary>
    /// Конвертирует данные.
    /// </summary>
    /// <param name="values">Входные значения.</param>
    /// <param name="targetType">Тип конвертирования.</param>
    /// <param name="parameter">Параметры биндинга.</param>
    /// <param name="culture">Культура.</param>
    /// <returns>Конвертированные значения.</returns>
    public object Convert(
        object[] values,
        Type targetType, 
        object parameter,
        CultureInfo culture)
    {
        // The first bound value is overwritten with the second, and the second is what is shown.
        values[0] = values[1];
        return values[1];
    }

    /// <summary>
    /// Конвертирует данные обратно.
    /// </summary>
    /// <param name="value">Входное значение.</param>
    /// <param name="targetTypes">Тип конвертирования.</param>
    /// <param name="parameter">Параметры биндинга.</param>
    /// <param name="culture">Культура.</param>
    /// <returns>Конвертированные значения.</returns>
    public object[] ConvertBack(
        object value, 
        Type[] targetTypes, 
        object parameter, 
        CultureInfo culture)
    {
        // The same value is written back to both bound sources, keeping them equal.
        return new object[]{value, value};
    }
}
