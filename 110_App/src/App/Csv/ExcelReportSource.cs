/*
 * Opens one spreadsheet file in a hidden spreadsheet application over COM and serves it as an
 * ISession. Items lists the worksheet names in workbook order, and ItemAt builds an ExcelRowSet
 * for one zero-based sheet, sharing the same ExcelHost and Workbook2. Every late-bound call runs
 * inside the host's culture scope. Dispose releases the workbook and then the host.
 */
using System;
using System.Collections;
using App.Import2;
using App.Resources;
using PersonalPropertyReports;

namespace App.Csv
{
    public class ExcelReportSource : ISession, IDisposable
    {
        
        private ExcelHost host;
        private Workbook2 workbook;

        /// <summary>
        /// If any step fails, Dispose releases whatever was already created before the exception is
        /// rethrown unchanged; workbook is still null at that point unless the open succeeded.
        /// </summary>
        public ExcelReportSource(string fileName)
        {
            host = new ExcelHost();

            try
            {
                using (host.BeginCultureScope())
                {
                    host.SetVisible(false);

                    Log.Info(string.Format(StringTable.OpeningFileFormat(), fileName));
                    
                    // The wrapper is released right after opening, and only the returned Workbook2
                    // is kept.
                    using (ExcelApplication application = host.GetApplicationWrapper())
                    {
                        workbook = application.GetProperty(fileName);
                    }
                }
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        #region IResultSetRetriever Members

        public void Attach(IItemSet itemSet, Document2 document)
        {
        }

        public IItemSet ItemAt(int index)
        {
            // Each call loads the sheet's cells anew. The index is zero-based and is converted by
            // WorksheetCollection.GetItem.
            return new ExcelRowSet(host, workbook, index);
        }

        public void Dispose()
        {
            // A second call finds host null and does nothing. The workbook is released before the
            // host, inside the host's culture scope.
            if (host != null)
            {
                using (host.BeginCultureScope())
                {
                    if (workbook != null)
                    {
                        workbook.Dispose();
                        workbook = null;
                    }

                    host.Dispose();
                }

                host = null;
            }
        }

        #endregion

        #region DataTransfer Members

        public IEnumerable Items()
        {
            // Needs the source undisposed, because host and workbook are null afterwards. Each
            // intermediate COM wrapper is disposed as soon as its name is read.
            using (host.BeginCultureScope())
            {
                ArrayList names = new ArrayList();
                using (WorksheetCollection sheets = workbook.GetWorksheets())
                {
                    for (int count = sheets.GetCount(), i = 0; i < count; i++)
                    {
                        using (Worksheet2 sheet = sheets.GetItem(i))
                        {
                            names.Add(sheet.GetName());
                        }
                    }
                }

                return names;
            }
        }

        public string SessionId
        {
            get { return StringTable.ExcelSessionId(); }
        }

        public bool IsOpen
        {
            // Reports open even after Dispose.
            get { return true; }
        }

        #endregion
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
    }
}
