using System;
using System.Collections;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security.Cryptography.X509Certificates;
using MIRENOR.API.Interfaces.DigitalSignature;

namespace MIRENOR.API.Service.DigitalSignature;

/// <summary>
/// Представляет репозиторий (хранилище сертификатов) из системы (Windows)
/// </summary>
public class CertificateStore : ICertificateStore
{
	/// <summary>
	/// Cached only through CurrentUser; each instance still opens its own store in its constructor.
	/// </summary>
	private static CertificateStore _currentUser;
	/// <summary>
	/// Read once per instance, so a settings change applies only to stores created after it.
	/// </summary>
	private readonly bool ValidOnly = SignatureSettings.ValidOnly;
	private X509Store _x509Store;

	/// <summary>
	/// Конструктор
	/// </summary>
	public CertificateStore()
	{
		_x509Store = new X509Store();
		// OpenExistingOnly is passed without a read flag, and the parameterless X509Store is the
		// current user's personal store.
		_x509Store.Open(OpenFlags.OpenExistingOnly);
	}

	/// <summary>
	/// Хранилище компьютера текущего пользователя
	/// </summary>
	public ICertificateStore CurrentUser => _currentUser ?? (_currentUser = new CertificateStore());

	/// <summary>
	/// Получить список сертификатов
	/// </summary>
	/// <returns></returns>
	public IEnumerable GetCertificates()
	{
		var certificatesFromStore = GetCertificatesFromStore();
		if (ValidOnly)
			certificatesFromStore = certificatesFromStore.Find(X509FindType.FindByTimeValid, DateTime.Now, ValidOnly);
		// The enumeration is lazy, so certificates are wrapped only as the caller iterates.
		foreach (var certificate in certificatesFromStore)
			if (!ValidOnly || certificate.HasPrivateKey)
				yield return new Certificate(certificate);
	}

	/// <summary>
	/// Ищет сертификат по серийному номеру
	/// </summary>
	/// <param name="serialNum">Серийный номер</param>
	/// <returns></returns>
	public ICertificate FindBySerialNum(string serialNum)
	{
		// Finds the first match or returns null; with ValidOnly set, certificates that are invalid
		// or expired are not found.
		return _x509Store.Certificates.Find(X509FindType.FindBySerialNumber, serialNum, ValidOnly)
			.Cast<X509Certificate2>().Select(t => new Certificate(t)).FirstOrDefault();
	}

	private X509Certificate2Collection GetCertificatesFromStore()
	{
		return _x509Store.Certificates;
	}
}
