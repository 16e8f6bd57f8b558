using System;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Summary description for ExternalServiceException.
	/// </summary>
	public class ExternalServiceException : Exception
	{
		public ExternalServiceException() 
		{
		}

		public ExternalServiceException( string message ) : base( message )
		{
		}
	}
}
