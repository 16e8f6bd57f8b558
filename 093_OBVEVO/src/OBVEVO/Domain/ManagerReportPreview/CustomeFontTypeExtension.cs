/*
 * Reads CustomeFontTypeAttribute from CustomeFontType members by reflection and returns
 * string.Empty when a member carries none.
 */
using System;
using System.Linq;

namespace OBVEVO.Domain.ManagerReportPreview {
	public static class CustomeFontTypeExtension {
		/// <summary>
		/// Получение атрибута у записи в Enum
		/// </summary>
		public static T GetAttribute<T>(this CustomeFontType val) where T : CustomeFontTypeAttribute {
			// A value with no matching named member makes GetField return null, and the next call
			// then throws. SingleOrDefault throws if a member carries two matching attributes.
			return val.GetType().GetField(val.ToString())
				.GetCustomAttributes(false)
				.OfType<T>()
				.SingleOrDefault();
		}

		public static string GetDisplayName(this CustomeFontType val) {
			return val.GetAttribute<CustomeFontTypeAttribute>()?.DisplayName ?? string.Empty;
		}

		public static string GetFontValue(this CustomeFontType val) {
			return val.GetAttribute<CustomeFontTypeAttribute>()?.FontValue ?? string.Empty;
		}
	}
}
