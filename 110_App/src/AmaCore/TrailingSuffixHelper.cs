/*
 * Appends the suffix string from the string table to a non-empty value that does not already end
 * with it. Null or empty input is returned unchanged, and a value that already ends with the
 * suffix never gets a second copy.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.Drawing.Drawing2D;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using App.Resources;

namespace AmaCore
{
	[StandardModule]
	[ComVisible(true)]
	public sealed class TrailingSuffixHelper
	{
		public static string EnsureTrailingSuffix(string value)
		{
			string result;
			bool flag = string.IsNullOrEmpty(value);
			if (flag)
			{
				result = value;
			}
			else
			{
				bool flag2 = value.EndsWith(StringTable.BJ());
				if (flag2)
				{
					result = value;
				}
				else
				{
					result = value + StringTable.BJ();
				}
			}
			return result;
		}
	}
}
