using System.Collections;
using System.Runtime.CompilerServices;

namespace MIRENOR.API.Interfaces.DigitalSignature;

/// <summary>
/// Представляет репозиторий (хранилище сертификатов) из системы (Windows)
/// </summary>
public interface ICertificateStore
{
	/// <summary>
	/// Хранилище компьютера текущего пользователя
	/// </summary>
	ICertificateStore CurrentUser { get; }

	/// <summary>
	/// Получить список сертификатов
	/// </summary>
	/// <returns></returns>
	IEnumerable GetCertificates();

	/// <summary>
	/// Ищет сертификат по серийному номеру
	/// </summary>
	/// <param name="serialNum">Серийный номер</param>
	/// <returns></returns>
	ICertificate FindBySerialNum(string serialNum);
}
