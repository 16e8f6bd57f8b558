/*
 * Exception that carries a message together with the inner exception that caused it.
 */
using System;

namespace GARTARO.Data.CS
{
    public class DAOException : Exception
    {
        public DAOException(string message, Exception ex) : base(message, ex)
        {
        }
    }
}
