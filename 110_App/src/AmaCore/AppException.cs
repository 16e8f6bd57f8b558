/*
 * Defines a COM-visible ApplicationException subtype whose two constructors pass a message, and
 * optionally an inner exception, straight to the base.
 */
using System;

using System.Runtime.InteropServices;



namespace AmaCore;

	[ComVisible(true)]

    public  class AppException:System.ApplicationException
	{
		public AppException(string message) : base(message)
		{
			
		}

        public AppException(string message, Exception innerException) : base(message, innerException)
        {

        }
	}
