/*
 * Exception type carrying a message together with the error that caused it.
 */
using System;

namespace GARTARO.MassReport.Data
{
    internal class MassReportDAOException : Exception
    {
        internal MassReportDAOException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
