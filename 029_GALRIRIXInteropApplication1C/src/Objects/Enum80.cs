/*
 * Enum variant that keeps a local name and reads items by index through "Получить".
 */
using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	public class Enum80:Enum
	{
		public Enum80(string localName, object parent):base(parent)
		{
			_localName=localName;
		}

		/// <summary>
		/// Hides Enum.Count rather than overriding it, so calls through an Enum or IEnum reference
		/// still run the double version.
		/// </summary>
		public int Count()
		{
			return Convert.ToInt32(InvokeMethod("Count"));
		}

		public override object ValueByIndex(int index)
		{
			return InvokeMethod("Получить",index);
		}
	}
}
