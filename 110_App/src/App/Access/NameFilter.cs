/*
 * Checks a name against the codes of the exported file formats, ignoring case and surrounding
 * whitespace.
 */
using System;
using App.Formats2;
using App.Forms3;
using App.Resources;

namespace App.Access
{
	public abstract class NameFilter
	{
		public static bool IsExcluded(string name)
		{
			string text = name.Trim().ToLower();
			foreach (object obj in AppSettings2.Exported())
			{
				if (obj is FileFormat)
				{
					string text2 = ((FileFormat)obj).Code.Trim().ToLower();
					// Matches either the bare code or the code after a fixed prefix from the
					// string table; exported entries that are not a FileFormat are skipped.
					if (text == text2 || text == StringTable.CachedString122() + text2)
					{
						return true;
					}
				}
			}
			return false;
		}
	}
}
