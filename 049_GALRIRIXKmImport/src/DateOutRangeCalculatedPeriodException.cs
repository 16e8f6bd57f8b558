/*
 * Thrown by importer DoQuery methods when the requested date lies after the end of the calculated
 * bookkeeping period; constructors pass straight to ApplicationException.
 */
using System;

namespace GALRIRIX.KmImport
{
    public class DateOutRangeCalculatedPeriodException:ApplicationException
    {

        #region Methods

        public DateOutRangeCalculatedPeriodException() : base() { }
        public DateOutRangeCalculatedPeriodException(string message) : base(message) { }
        public DateOutRangeCalculatedPeriodException(string message, Exception innerException) : base(message, innerException) { }

        #endregion
    }

}
