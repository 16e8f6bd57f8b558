/*
 * An exception type that only passes a message and an inner exception to Exception.
 */
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class MimelioSubscriptionException : Exception
    {
        public MimelioSubscriptionException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
