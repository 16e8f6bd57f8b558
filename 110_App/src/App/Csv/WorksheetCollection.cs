/*
 * Wraps a workbook's worksheets, giving their count and zero-based access to each sheet as a
 * Worksheet2.
 */
using System.Globalization;
using App.Resources;

namespace App.Csv
{
    public class WorksheetCollection : App.Import2.ComObjectWrapper
    {
        public WorksheetCollection(CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        public int GetCount()
        {
            return (int)GetProperty(StringTable.CountProperty());
        }
        
        /// <summary>
        /// Gets the worksheet at the given zero-based index.
        /// </summary>
        public Worksheet2 GetItem(int index)
        {
            // The collection's Item member counts from 1, so index 0 asks for item 1.
            return new Worksheet2(Culture, GetPropertyWithArg(StringTable.ItemProperty(), index + 1));
        }
    }
}
