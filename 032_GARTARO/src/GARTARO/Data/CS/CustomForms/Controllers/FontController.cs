/*
 * Supplies the choices for the font dialog, namely every CustomeFontType value in order of
 * underlying value and sizes 8 to 12, plus the text of the link that opens it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Domain.ManagerReportPreview;

namespace GARTARO.Data.CS.CustomForms.Controllers
{
	public class FontController
	{
		public static List<byte> DefaultSizes
		{
			// A new list is built on each read, so a caller may change it without affecting
			// others.
			get { return new List<byte> { 8, 9, 10, 11, 12 }; }
		}
		
		public static List<CustomeFontType> GetDefaultFonts()
		{
			return Enum.GetValues(typeof(CustomeFontType)).Cast<CustomeFontType>().ToList();
		}

		/// <summary>
		/// Возвращает текст для ссылки перехода на форму изменения настроек шрифта
		/// </summary>
		public static string GetLinkText(FontModel font)
		{
			return $"Настройки шрифта: {font.FontType.GetDisplayName()}, {font.Size}";
		}
	}
}
