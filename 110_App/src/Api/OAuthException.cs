/*
 * Exception that stores a wrapped exception of its own, read through WrappedException(), rather
 * than passing it as the base InnerException. One constructor also sets the message; the other
 * leaves the base default message.
 */
using System;

namespace Api
{
    public class OAuthException : Exception
    {
        private Exception wrappedException;

        public Exception WrappedException()
        {
            return wrappedException;
        }

        private void SetWrappedException(Exception exception)
        {
            wrappedException = exception;
        }

        public OAuthException(Exception exception, string message) : base(message)
        {
            SetWrappedException(exception);
        }

        public OAuthException(Exception exception)
        {
            SetWrappedException(exception);
        }
    }
}
