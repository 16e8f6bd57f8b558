/*
 * Event data that carries one integer, set at construction and read back through GetIntValue; the
 * class is exposed to COM.
 */
using System;
using System.Runtime.InteropServices;

#nullable disable
namespace Reports
{
	[ComVisible(true)]
	public class IntValueEventArgs : EventArgs
	{
		private int value;

		public IntValueEventArgs(int value)
		{
			this.value = value;
		}

		public int GetIntValue()
		{
			return this.value;
		}
	}
}
