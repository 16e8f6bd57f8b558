/*
 * Exception type that carries a message together with the exception that caused it.
 */
using System;
using System.Runtime.InteropServices;

namespace DataSync
{
    [ComVisible(true)]
    public class RelocationException : Exception
    {
        public RelocationException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
