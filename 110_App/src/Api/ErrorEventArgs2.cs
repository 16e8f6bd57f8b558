/*
 * Event arguments that carry one exception, which is set once by the constructor through a private
 * setter and read through Error().
 */
using System;

namespace Api
{
    public class ErrorEventArgs2 : EventArgs
    {
        private Exception error;

        public Exception Error()
        {
            return error;
        }

        private void SetError(Exception exception)
        {
            error = exception;
        }

        public ErrorEventArgs2(Exception exception)
        {
            SetError(exception);
        }
    }
}
