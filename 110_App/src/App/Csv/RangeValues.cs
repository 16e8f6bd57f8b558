/*
 * Reads a range's values, raw or formatted, and casts them to a two-dimensional array. The cast
 * throws if the property returns anything else, such as a single value.
 */
using System.Globalization;
using App.Resources;

namespace App.Csv
{
    public class RangeValues : App.Import2.ComObjectWrapper
    {
        public RangeValues(CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        public object[,] GetValues()
        {
            return (object[,])GetProperty(StringTable.ValuesProperty());
        }

        public object[,] GetFormattedValues()
        {
            return (object[,])GetProperty(StringTable.FormattedValuesProperty());
        }
    }
}
