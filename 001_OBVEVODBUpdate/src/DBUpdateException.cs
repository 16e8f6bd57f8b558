/*
 * Exception type that pairs a message with the error that caused it.
 */
using System;

namespace OBVEVO.DBUpdate
{
    public class DBUpdateException : Exception
    {
        /// <summary>
        /// Passing ex to base exposes it as InnerException.
        /// </summary>
        public DBUpdateException(string message, Exception ex) : base(message, ex) { }
    }
}
