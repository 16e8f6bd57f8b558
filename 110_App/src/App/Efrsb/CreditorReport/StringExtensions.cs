/*
 * Extension method replacing every occurrence of one StringTable entry with another; null and
 * empty strings are returned unchanged.
 */
using System;
using App.Resources;

namespace App.Efrsb.CreditorReport
{
	public static class StringExtensions
	{
		public static string NormalizeSeparators(this string value)
		{
			if (string.IsNullOrEmpty(value))
			{
				return value;
			}
			return value.Replace(StringTable.Cw(), StringTable.d());
		}
	}
}
