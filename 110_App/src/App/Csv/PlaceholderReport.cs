/*
 * Session for a CSV file. It presents a single unnamed item and hands out a new CsvReader over the
 * stored path and options for that item. Attach and Dispose do nothing.
 */
using System;
using System.Collections;
using App.Import2;
using PersonalPropertyReports;

namespace App.Csv
{
	public class PlaceholderReport : ISession, IDisposable
	{
        private string path;
        private ReaderOptions options;

        public string SessionId
        {
            get { return string.Empty; }
        }

        public bool IsOpen
        {
            get { return true; }
        }

        #region IResultSetRetriever Members

        public void Attach(IItemSet itemSet, Document2 document)
        {
        }


        public PlaceholderReport(string path, ReaderOptions options)
        {
            this.path = path;
            this.options = options;
        }


        public IEnumerable Items()
        {
            // Exactly one item, the empty string, so callers see a single entry.
            yield return string.Empty;
        }

        public IItemSet ItemAt(int index)
        {
            // The index is ignored. Every call opens a new reader, which the caller owns.
            return new CsvReader(path, options);
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
        }

        #endregion
	}
}
