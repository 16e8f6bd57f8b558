/*
 * Event data that carries one string, set at construction and returned unchanged by GetTextValue;
 * the class is exposed to COM.
 */
using System;
using System.Runtime.InteropServices;

#nullable disable
namespace Reports
{
	[ComVisible(true)]
	public class TextValueEventArgs : EventArgs
	{
		private string text;

		public TextValueEventArgs(string text)
		{
			this.text = text;
		}

		public string GetTextValue()
		{
			return this.text;
		}
	}
}
