/*
 * Marks CustomeFontType members with a display name and a font value. One argument sets both to
 * that string, and no arguments sets both empty.
 */
using System;

namespace OBVEVO.Domain.ManagerReportPreview {
	public class CustomeFontTypeAttribute : Attribute {
		public string DisplayName { get; private set; }
		public string FontValue { get; private set; }

		public CustomeFontTypeAttribute() : this(string.Empty) {
		}

		public CustomeFontTypeAttribute(string displayName) : this(displayName, displayName) {
		}

		public CustomeFontTypeAttribute(string displayName, string fontValue) {
			DisplayName = displayName;
			FontValue = fontValue;
		}
	}
}
