/*
 * Wraps one worksheet. GetName reads its name as a string, and GetRanges wraps its cells member as
 * a RangeCollection that ExcelRowSet sizes and reads.
 */
using System.Globalization;
using App.Resources;

namespace App.Csv
{
    public class Worksheet2 : App.Import2.ComObjectWrapper
    {
        public Worksheet2(CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        public string GetName()
        {
            return (string)GetProperty(StringTable.NameProperty());
        }

        public RangeCollection GetRanges()
        {
            return new RangeCollection(Culture, GetProperty(StringTable.CellsProperty()));
        }
    }
}
