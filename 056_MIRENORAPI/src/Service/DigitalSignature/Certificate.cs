using System;
using System.Runtime.CompilerServices;
using System.Security.Cryptography.X509Certificates;
using MIRENOR.API.Interfaces.DigitalSignature;
using MIRENOR.API.Service.DigitalSignature.Utils;

namespace MIRENOR.API.Service.DigitalSignature;

/// <summary>
/// Предоставляет методы взаимодействия с сертификатом ЭП
/// </summary>
public class Certificate : ICertificate
{
	/// <summary>
	/// Holds the certificate passed in; the properties below are filled once from it and are not
	/// refreshed later.
	/// </summary>
	private X509Certificate2 _x509;

	/// <summary>
	///     Конструктор
	/// </summary>
	/// <param name="cert">Сертификат ЭП</param>
	public Certificate(X509Certificate2 cert)
	{
		_x509 = cert;
		// The display properties are read here once, so a null certificate fails in the
		// constructor and not later.
		FillCertificateData(cert);
	}

	/// <summary>
	///     Серийный номер сертификата
	/// </summary>
	public string SerialNumber { get; private set; }

	/// <summary>
	///     Владелец сертификата
	/// </summary>
	public string UserName { get; private set; }

	/// <summary>
	///     Издатель сертификата (удостоверяющий центр)
	/// </summary>
	public string VerificationCenterName { get; private set; }

	/// <summary>
	///     Действителен до
	/// </summary>
	public DateTime ValidUntil { get; private set; }

	/// <summary>
	///     Сертификат ЭП
	/// </summary>
	public X509Certificate2 X509Certificate2 => _x509;

	/// <summary>
	///     Вывод данных сертификата на форму
	/// </summary>
	public void DisplayCertificateInfo()
	{
		X509Certificate2UI.DisplayCertificate(_x509);
	}

	/// <summary>
	///     Подписывает файл с указанным именем
	/// </summary>
	/// <param name="filename">Имя файла для подписи</param>
	public void Sign(string filename, string signname)
	{
		// Always signs with the certificate this instance was built from.
		SignBy(filename, signname, _x509);
	}

	/// <summary>
	///     Подписание файла выбранной подписью
	/// </summary>
	/// <param name="filename">Имя файла для подписи</param>
	/// <param name="cert">ЭП для подписи</param>
	public void SignBy(string filename, string signname, X509Certificate2 cert)
	{
		// The whole file is read into memory before signing, so memory use grows with file size.
		var signedMessage = EncryptionUtils.Sign(System.IO.File.ReadAllBytes(filename), cert);
		// The output is a detached CMS signature that holds no file content, and an existing file
		// at signname is overwritten.
		System.IO.File.WriteAllBytes(signname, signedMessage);
	}

	private void FillCertificateData(X509Certificate2 cert)
	{
		UserName = cert.GetNameInfo(X509NameType.SimpleName, false);
		// Passing true takes the simple name from the issuer, not from the subject.
		VerificationCenterName = cert.GetNameInfo(X509NameType.SimpleName, true);
		ValidUntil = cert.NotAfter;
		SerialNumber = cert.SerialNumber;
	}
}
