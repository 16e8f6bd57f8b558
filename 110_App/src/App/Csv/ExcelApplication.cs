/*
 * Wraps, through late-bound COM calls, the object the host returns for opening files. Quit invokes
 * a member by name. GetProperty is declared with new and opens a file, returning the result as a
 * Workbook2 with this wrapper's culture; a call made through a ComObjectWrapper reference runs the
 * base getter instead.
 */
using System;
using System.Globalization;
using App.Resources;

namespace App.Csv
{
    public class ExcelApplication : App.Import2.ComObjectWrapper
    {
        #region Constructors

        public ExcelApplication(CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        #endregion
        #region Public methods

        public void Quit()
        {
            base.GetProperty(StringTable.QuitMethod());
        }

        /// <summary>
        /// Opens the given workbook file.
        /// </summary>
        public new Workbook2 GetProperty(string fileName)
        {
            Quit();

            // The file name is followed by twelve Type.Missing values, which leave the remaining
            // optional parameters of the late-bound open call at their defaults.
            return new Workbook2(Culture, GetPropertyWithArgs(StringTable.OpenMethod(), new object[] { fileName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing }));
        }
        #endregion
    }
}
