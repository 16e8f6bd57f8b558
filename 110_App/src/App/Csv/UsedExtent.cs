/*
 * Reads the row and column counts of a wrapped range by late-bound property names and casts each
 * result to int.
 */
using System.Globalization;
using App.Resources;

namespace App.Csv
{
    public class UsedExtent : App.Import2.ComObjectWrapper
    {
        public UsedExtent(CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        public int GetRowCount()
        {
            return (int)GetProperty(StringTable.RowsCountProperty());
        }

        public int GetColumnCount()
        {
            return (int)GetProperty(StringTable.ColumnsCountProperty());
        }
    }
}
