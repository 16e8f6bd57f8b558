using System;
using System.Runtime.CompilerServices;

namespace MIRENOR.API.Enums;

/// <summary>
/// Ошибки валидации PDF
/// </summary>
[Flags]
public enum PDFValidationErrors : byte
{
	/// <summary>
	/// Нет ошибок
	/// </summary>
	None = 0,

	/// <summary>
	/// PDF не существует
	/// </summary>
	PDFNotExist = 1,

	/// <summary>
	/// Размер PDF больше 5 МБ
	/// </summary>
	PDFSizeMoreFiveMB = 1 << 1,

	/// <summary>
	/// Количество страниц в PDF больше 5
	/// </summary>
	PDFPagesNumMoreFive = 1 << 2
}
