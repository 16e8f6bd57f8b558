/*
 * Limits text to a field's maximum length and collects the names of fields that were cut.
 */
using System.Collections;

namespace App.Access
{
	public class TextBase
	{
		/// <summary>
		/// Null becomes an empty string with no warning. Text within maxLength is returned as is.
		/// Longer text keeps its first maxLength characters and adds fieldName to warnings,
		/// creating the list on first use; "abcdef" with 4 gives "abcd".
		/// </summary>
		protected static string TruncateText(string text, string fieldName, int maxLength, ref ArrayList warnings)
		{
			if (text == null)
			{
				return string.Empty;
			}
			if (text.Length <= maxLength)
			{
				return text;
			}
			if (warnings == null)
			{
				warnings = new ArrayList();
			}
			warnings.Add(fieldName);
			return text.Remove(maxLength, text.Length - maxLength);
		}
	}
}

namespace App.Forms3
{
	public class TextTransformer : App.Access.TextBase
	{
		public TextTransformer()
		{
		}

		public static TextTransformer Create()
		{
			return new TextTransformer();
		}

		public void ApplyRecord(IDataContext record, ref ArrayList warnings)
		{
		}
	}
}
