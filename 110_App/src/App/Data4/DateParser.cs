using System;
using App.Resources;

namespace App.Data4
{
	internal sealed class DateParser
	{
		/// <summary>
		/// Uses only the first 14 characters, the date-and-time digits. A shorter string throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public static DateTime ParseWmiDate(string value)
		{
			return DateTime.ParseExact(value.Substring(0, 14), StringTable.aVY(), System.Globalization.CultureInfo.InvariantCulture);
		}
	}
}
