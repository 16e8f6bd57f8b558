/*
 * Exception signalling a stopped data exchange, always carrying a fixed Russian message and an
 * optional inner cause.
 */
using System;

namespace OBVEVO.DataExchange
{
    public class DataTransferCancelledException : Exception
    {
        /// <summary>
        /// Chains with a null inner exception.
        /// </summary>
        public DataTransferCancelledException() : this(null)
        {
        }

        public DataTransferCancelledException(Exception innerException) : base("Обмен данными остановлен", innerException)
        {

        }
    }
}
