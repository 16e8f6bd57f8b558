using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace MIRENOR.API.Service.DigitalSignature.Utils;

/// <summary>
/// Вспомогательный класс с методами ЭП
/// </summary>
internal static class EncryptionUtils
{
	/// <summary>
	/// Метод, возвращающий MD5 хэш файла
	/// </summary>
	/// <param name="filename"></param>
	/// <returns></returns>
	internal static byte[] GetMD5HashFromFile(string filename)
	{
		using (var md5 = MD5.Create())
		using (var fs = File.OpenRead(filename))
		{
			return md5.ComputeHash(fs);
		}
	}

	/// <summary>
	/// Подписывание файла
	/// </summary>
	/// <param name="dataToSign"></param>
	/// <param name="cert"></param>
	/// <returns></returns>
	internal static byte[] Sign(byte[] dataToSign, X509Certificate2 cert)
	{
		// The true flag makes the signature detached, so whoever checks it needs the original
		// bytes.
		var content = new SignedCms(new ContentInfo(dataToSign), true);
		var cmsSigner = new CmsSigner(cert)
		{
			IncludeOption = X509IncludeOption.WholeChain
		};

		// Signing time is the local clock, and it is added as a signed attribute.
		cmsSigner.SignedAttributes.Add(new Pkcs9SigningTime(DateTime.Now));
		content.ComputeSignature(cmsSigner);

		return content.Encode();
	}

	/// <summary>
	/// Возвращает коллекцию сертификатов подписи файла
	/// </summary>
	/// <param name="fileBytes">Файл</param>
	/// <param name="sigFileBytes"></param>
	/// <returns></returns>
	internal static X509Certificate2Collection GetCertificatesFromSIGBySignedFile(byte[] fileBytes,
		byte[] sigFileBytes)
	{
		// The content must be the exact bytes that were signed, because the signature is detached.
		var contentInfo = new ContentInfo(fileBytes);
		var signCms = new SignedCms(contentInfo, true);
		signCms.Decode(sigFileBytes);
		// With true, only the signature math is checked, not the certificate chain or its
		// validity; a mismatch throws CryptographicException.
		signCms.CheckSignature(true);

		return signCms.Certificates;
	}
}
