using System;
using System.Runtime.InteropServices;

namespace App.Data4
{
	[ComVisible(true)]
	public class DocumentException : Exception
	{
		/// <summary>
		/// code becomes Code, details becomes Details, message becomes the message, and
		/// innerException becomes the inner exception.
		/// </summary>
		public DocumentException(string code, string details, string message, Exception innerException) : base(message, innerException)
		{
			this.Code = code;
			this.Details = details;
		}

		public readonly string Code;

		public readonly string Details;
	}
}
