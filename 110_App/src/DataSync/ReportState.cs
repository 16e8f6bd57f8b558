/*
 * Starts at 1, and each code string equals the member's numeric value.
 */
using App.Core2;
using System.Runtime.InteropServices;

namespace DataSync
{
	[ComVisible(true)]
	public enum ReportState
	{
		[EnumTitles("1", "Готово")]
		Ready = 1,
		[EnumTitles("2", "Выполняется")]
		InProgress,
		[EnumTitles("3", "Не найдено")]
		NotFound
	}
}
