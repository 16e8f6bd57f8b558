/*
 * Wraps a list of ReportRow objects and enumerates the status object of each Passed row, skipping
 * Neutral and Failed rows. Every element must be a ReportRow, or MoveNext throws
 * InvalidCastException.
 */
using System.Collections;
 
namespace App.Import2
{
    internal class ResultRowEnumerable : IEnumerable
    {
        private IList items;
        public ResultRowEnumerable(IList items)
        {
            this.items = items;
        }

        public IEnumerator GetEnumerator()
        {
            // Each call wraps a fresh enumerator of the list, so enumerations are independent.
            return new ResultEnumerator(items.GetEnumerator());
        }
    }
    internal class ResultEnumerator : IEnumerator
    {
        private IEnumerator inner;
        private ITypeProvider current;
        public ResultEnumerator(IEnumerator inner)
        {
            this.inner = inner;
        }

        public void Reset()
        {
            inner.Reset();
        }

        public object Current
        {
            // Null before the first successful MoveNext; Reset does not clear it.
            get { return current; }
        }

        /// <summary>
        /// Advances the inner enumerator until a Passed row appears or the list ends. For rows
        /// Failed, Passed, Neutral it yields one status and then returns false.
        /// </summary>
        public bool MoveNext()
        {
            ReportRow row;
            do
            {
                if (!inner.MoveNext()) return false;
                row = (ReportRow)inner.Current;
            }
            while (row.State != ReportRow.ResultState.Passed);
            current = row.GetStatus();
            return true;
        }
    }
}
