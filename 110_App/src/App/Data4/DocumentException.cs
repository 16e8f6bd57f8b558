using System;
using System.Runtime.InteropServices;

namespace App.Data4
{
	[ComVisible(true)]
	public class DocumentException : Exception
	{
		/// <summary>
		/// aa becomes Code, ab becomes Details, ac becomes the message, and ad becomes the inner
		/// exception.
		/// </summary>
		public DocumentException(string aa, string ab, string ac, Exception ad) : base(ac, ad)
		{
			this.Code = aa;
			this.Details = ab;
		}

		public readonly string Code;

		public readonly string Details;
	}
}
