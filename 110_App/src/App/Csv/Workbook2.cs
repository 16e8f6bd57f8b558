/*
 * Wraps an open workbook and exposes its worksheets as a WorksheetCollection with the same
 * culture.
 */
using App.Resources;

namespace App.Csv
{
    public class Workbook2 : App.Import2.ComObjectWrapper
    {
        public Workbook2(System.Globalization.CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        public WorksheetCollection GetWorksheets()
        {
            return new WorksheetCollection(Culture, GetProperty(StringTable.WorksheetsProperty()));
        }
    }
}
