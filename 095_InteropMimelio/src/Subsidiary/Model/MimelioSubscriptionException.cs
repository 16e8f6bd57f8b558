/*
 * Exception that wraps an underlying cause with a message and always requires both.
 */
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class MimelioSubscriptionException : Exception
    {
        public MimelioSubscriptionException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
