/*
 * Defines exceptions for a stopped data exchange and for CaseBook errors; the CaseBook error
 * carries an optional HTTP status and name.
 */
using System;
using System.Net;

namespace OBVEVO.CaseBook
{
    public class DataTransferCancelledException : Exception
    {
        /// <summary>
        /// Passes null on to the second constructor, which gives the fixed message with no inner
        /// exception.
        /// </summary>
        public DataTransferCancelledException() : this(null) { }
        public DataTransferCancelledException(Exception innerException) : base("Обмен данными остановлен", innerException) { }

    }

    public class CaseBookException : Exception
    {
        public HttpStatusCode? Code { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// Code and Name stay null when the exception is built from a message and an inner
        /// exception.
        /// </summary>
        public CaseBookException(string errorMessage, Exception innerException) : this(errorMessage, innerException, null, null) { }
        public CaseBookException(string errorMessage, HttpStatusCode code, string name) : this(errorMessage, null, code, name) { }
        public CaseBookException(string errorMessage, Exception innerException, HttpStatusCode? code, string name) : base(errorMessage, innerException)
        {
            Code = code;
            Name = name;
        }
    }
}
