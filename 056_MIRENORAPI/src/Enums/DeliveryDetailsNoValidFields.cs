using System;
using System.Runtime.CompilerServices;
using MIRENOR.API.Models;

namespace MIRENOR.API.Enums;

/// <summary>
/// Невалидные поля для заполнения метаданных письма
/// </summary>
[Flags]
public enum DeliveryDetailsNoValidFields
{
	/// <summary>
	/// Все валидно
	/// </summary>
	None = 0,

	/// <summary>
	/// Имя файла
	/// </summary>
	FILE_NAME = 1 << 0,

	/// <summary>
	/// Адрес назначения
	/// </summary>
	ADDRESSLINE_TO = 1 << 1,

	/// <summary>
	/// Тип получателя
	/// </summary>
	RECIPIENT_TYPE = 1 << 2,

	/// <summary>
	/// Название организации или ФИО адресата
	/// </summary>
	RECIPIENT = 1 << 3,

	/// <summary>
	/// Регистрационный номер отправления
	/// </summary>
	LETTER_REG_NUMBER = 1 << 4,

	/// <summary>
	/// Категория почтового отправления
	/// </summary>
	MAILCATEGORY = 1 << 5,

	/// <summary>
	/// Адрес возврата
	/// </summary>
	ADDRESSLINE_RETURN = 1 << 6,

	/// <summary>
	/// ИНН
	/// </summary>
	INN = 1 << 7,

	/// <summary>
	/// СНИЛС
	/// </summary>
	SNILS = 1 << 8,

	/// <summary>
	/// КПП
	/// </summary>
	KPP = 1 << 9,

	/// <summary>
	/// Заголовок письма
	/// </summary>
	LETTER_TITLE = 1 << 10,

	/// <summary>
	/// Режим проверки адреса назначения
	/// </summary>
	WOMAILRANK = 1 << 11,

	/// <summary>
	/// Дополнительная информация
	/// </summary>
	ADDITIONAL_INFO = 1 << 12,

	/// <summary>
	/// Комментарий об отправлении
	/// </summary>
	LETTER_COMMENT = 1 << 13,

	/// <summary>
	/// Тип уведомления
	/// </summary>
	NOTIFICATIONTYPE = 1 << 14,

	/// <summary>
	/// Дополнительная информация об отправлении
	/// </summary>
	SENDERCOMMENT = 1 << 15,

	/// <summary>
	/// Номер второй страницы сопроводительного документа (уведомление, опись и т.д.)
	/// </summary>
	M4D_REFERENCE = 1 << 16,

	/// <summary>
	/// Запрашиваемая информация об отправлении для второй страницы сопроводительного документа
	/// </summary>
	M4D_INFO = 1 << 17
}
