using System;
using System.Runtime.CompilerServices;

namespace MIRENOR.API.Enums;

/// <summary>
/// Ошибки валидации ZIP-архива
/// </summary>
[Flags]
public enum ZIPArchiveValidationErrors : short
{
	/// <summary>
	/// Все валидно
	/// </summary>
	None = 0,

	/// <summary>
	/// ZIP-архива не существует
	/// </summary>
	ZIPNotExist = 1,

	/// <summary>
	/// Размер ZIP-архива превышает 100 МБ
	/// </summary>
	ZIPSizeMore100MB = 1 << 1,

	/// <summary>
	/// Количество отправлений в архиве превышает 5 000
	/// </summary>
	MailsCountMoreThan5000 = 1 << 2,

	/// <summary>
	/// Excel-файла с метаданными не существует
	/// </summary>
	ExcelNotExist = 1 << 3,

	/// <summary>
	/// В архиве существует несколько Excel-файлов с метаданными
	/// </summary>
	MultipleExcelExist = 1 << 4,
	
	/// <summary>
	/// В архиве содержатся файлы, которых нет в Excel-файле с метаданными
	/// </summary>
	HasFilesThatNotInExcel = 1 << 5,

	/// <summary>
	/// В Excel-файле содержатся файлы метаданных, которых нет в архиве
	/// </summary>
	HasFilesInExcelButNotInArchive = 1 << 6,

	/// <summary>
	/// Размер одного из PDF-файла превышает 5 МБ
	/// </summary>
	PDFSizeMore5MB = 1 << 7,
	
	/// <summary>
	/// Размер одного из SIG-файла превышает 1 МБ
	/// </summary>
	SIGSizeMore1MB = 1 << 8,

	/// <summary>
	/// Количество PDF в архиве превышает 5 000
	/// </summary>
	PDFCountMoreThan5000 = 1 << 9,

	/// <summary>
	/// Количество SIG в архиве превышает 5 000
	/// </summary>
	SIGCountMoreThan5000 = 1 << 10,
	
	/// <summary>
	/// Excel-файла с метаданными неккоректный или пустой
	/// </summary>
	ExcelIncorrectOrEmpty = 1 << 11,

	/// <summary>
	/// Files in the archive share a name. The flags combine, and the short base type leaves room
	/// for bits up to 14.
	/// </summary>
	DuplicateNameFiles = 1 << 12
}
