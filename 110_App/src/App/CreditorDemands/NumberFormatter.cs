/*
 * Formats a double with one of two StringTable format strings, chosen by the ThreeDecimals flag,
 * after optional scaling and truncation. FormatString parses text into a number first and then
 * follows the same path.
 */
using System;
using App.Resources;

namespace App.CreditorDemands;

public static class NumberFormatter
{
    /// <summary>
	/// Формат округления до сотых долей
	/// </summary>
	public const string TwoDecimalFormat = "{0:#,0.00}";

    /// <summary>
    /// Формат округления до тысячных долей
    /// </summary>
    public const string ThreeDecimalFormat = "{0:#,0.000}";

    public static string SelectFormat(bool vПоТысячам = false)
    {
        if (!vПоТысячам)
        {
            return StringTable.CachedString973();
        }
        return StringTable.CachedString974();
    }


    public static string FormatString(string первОбр, FormatOptions vИзменения = FormatOptions.None)
    {
        double vValue;
        // Dots become commas before culture-dependent parsing. If TryParse fails it leaves vValue
        // at 0, so bad text is printed as zero; null input throws on Replace.
        Double.TryParse(первОбр.Replace('.', ','), out vValue);
        return FormatNumber(vValue, vИзменения);
    }

    public static string FormatNumber(double vЗначение, FormatOptions vИзменения = FormatOptions.None)
    {
        bool поТысячам = vИзменения.HasFlag(FormatOptions.ThreeDecimals);
        string выв = SelectFormat(поТысячам);
        // ScaleThousands divides by 1000 only when ThreeDecimals is also set; on its own it
        // changes nothing.
        if (vИзменения.HasFlag(FormatOptions.ScaleThousands))
            vЗначение = поТысячам ? vЗначение/1000 : vЗначение;
        if (vИзменения.HasFlag(FormatOptions.Truncate))
        {
            int умн = поТысячам ? 1000 : 100;
            // Truncation cuts toward zero at the chosen precision: 2.3456 becomes 2.34 and -2.3456
            // becomes -2.34, because the sign is removed before Floor and restored afterwards. The
            // decimal cast throws OverflowException for magnitudes beyond the decimal range.
            vЗначение = Math.Sign(vЗначение) * (double)(Math.Floor((decimal)Math.Abs(vЗначение) * умн) / умн);
        }
        return string.Format(выв, vЗначение);
    }

    [Flags]
    public enum FormatOptions
    {
        None = 0,
        ThreeDecimals = 1,
        /// <summary>
        /// Округление всегда в сторону 0
        /// </summary>
        Truncate = 2,
        ScaleThousands = 4,
    }
}
