/*
 * Wraps another exception, exposed through BaseException, with an optional message; the wrapped
 * exception is kept only in that property and is not passed to the base constructor as
 * InnerException.
 */
using System;

namespace OBVEVO.Analytics.API
{
    public class AnaliticsAPIException : Exception
    {
        Exception baseException;

        public Exception BaseException
        {
            get { return baseException; }
            private set { baseException = value; }
        }

        public AnaliticsAPIException(Exception e, string msg) : base(msg) {
            BaseException = e;
        }

        public AnaliticsAPIException(Exception e) 
        {
            BaseException = e;
        }
    }
}
