/*
 * Exception type that the data-access classes throw to wrap a failed database operation.
 */
using System;

namespace DataSync
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DataAccessException : Exception
	{
		public DataAccessException(string message, Exception innerException) : base(message, innerException)
		{
		}
	}
}
