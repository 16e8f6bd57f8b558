/*
 * Starts at 1, so 0 matches no member; the codes "1" to "3" equal the numeric values.
 */
using App.Core2;
using System.Runtime.InteropServices;

namespace DataSync
{
	[ComVisible(true)]
	public enum EntityType
	{
		[EnumTitles("1", "ЮЛ")]
		LegalEntity = 1,
		[EnumTitles("2", "ИП")]
		Entrepreneur,
		[EnumTitles("3", "ФЛ")]
		Individual
	}
}
