using System;
using System.Runtime.CompilerServices;

namespace MIRENOR.API.Enums;

/// <summary>
/// Ошибки валидации подписи
/// </summary>
[Flags]
public enum SignatureValidationErrors : byte
{
	/// <summary>
	/// Все валидно
	/// </summary>
	None = 0,

	/// <summary>
	/// Размер PDF больше 5 МБ
	/// </summary>
	PDFMoreThan5MB = 1,

	/// <summary>
	/// Размер подписи больше 1 МБ
	/// </summary>
	SIGMoreThan1MB = 1 << 1,

	/// <summary>
	/// Сертификат принадлежит организации, которая попала в черный список Роскомнадзора
	/// </summary>
	MaliciousSigner = 1 << 2,

	/// <summary>
	/// Срок действия сертификата истек
	/// </summary>
	NotValidCertificateDate = 1 << 3,

	/// <summary>
	/// Файл не подписан
	/// </summary>
	NotSigned = 1 << 4
}
