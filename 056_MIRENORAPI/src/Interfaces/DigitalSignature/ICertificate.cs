using System;
using System.Runtime.CompilerServices;
using System.Security.Cryptography.X509Certificates;

namespace MIRENOR.API.Interfaces.DigitalSignature;

/// <summary>
/// Предоставляет методы взаимодействия с сертификатом ЭП
/// </summary>
public interface ICertificate
{
	/// <summary>
	/// Серийный номер сертификата
	/// </summary>
	string SerialNumber { get; }

	/// <summary>
	/// Владелец сертификата
	/// </summary>
	string UserName { get; }

	/// <summary>
	/// Издатель сертификата (удостоверяющий центр)
	/// </summary>
	string VerificationCenterName { get; }

	/// <summary>
	/// Действителен до
	/// </summary>
	DateTime ValidUntil { get; }

	/// <summary>
	/// Сертификат ЭП
	/// </summary>
	X509Certificate2 X509Certificate2 { get; }

	/// <summary>
	/// Вывод данных сертификата на форму
	/// </summary>
	void DisplayCertificateInfo();

	/// <summary>
	/// Подписывает файл с указанным именем
	/// </summary>
	/// <param name="filename">Имя файла для подписи</param>
	void Sign(string filename, string signname);

	/// <summary>
	/// Подписание файла выбранной подписью
	/// </summary>
	/// <param name="filename">Имя файла для подписи</param>
	/// <param name="cert">ЭП для подписи</param>
	void SignBy(string filename, string signname, X509Certificate2 cert);
}
