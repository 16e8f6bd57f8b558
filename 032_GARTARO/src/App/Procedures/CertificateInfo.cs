using System;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using Newtonsoft.Json;

namespace App.Procedures
{
	/// <summary>
	/// Информация об этом клиенте - его сертификат
	/// </summary>
	[Serializable]
	internal class CertificateInfo
	{
		/// <summary>
		/// Имя пользователя, которому выдан этот сертификат
		/// </summary>
		[JsonProperty("userName")]
		public string UserName { get; set; }

		/// <summary>
		/// Серийный номер сертификата
		/// </summary>
		[JsonProperty("serialNumber")]
		public string SerialNumber { get; set; }

		/// <summary>
		/// Действителен до
		/// </summary>
		[JsonProperty("untilDate")]
		public string UntilDate { get; set; }

		/// <summary>
		/// УЦ, выдавший сертификат
		/// </summary>
		[JsonProperty("issuer")]
		public string Issuer { get; set; }

		internal CertificateInfo(X509Certificate2 cert)
		{
			// With false the subject's simple name is read. With true, on the line below, the
			// issuer's simple name is read.
			UserName = cert.GetNameInfo(X509NameType.SimpleName, false);
			SerialNumber = cert.SerialNumber;
			// The short date format comes from the current culture, so this text differs between
			// machines with different regional settings.
			UntilDate = cert.NotAfter.ToShortDateString();
			Issuer = cert.GetNameInfo(X509NameType.SimpleName, true);
		}

		internal CertificateInfo()
		{
		}
	}
}
