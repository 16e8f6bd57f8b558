/*
 * Holds one certificate's details (type, series, number, issuer, date and file path) for JSON
 * exchange, with the date read and written through DateConverter. The constructor that takes a
 * type fills Name from GetDefaultDocumentName, and Clone builds a new instance from the current
 * values.
 */
using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.PassportDocument
{
	/// <summary>
	/// Информация для свидетельств о: рождения, удочерения/усыновления, браке, разводе, смерти супруга, наследстве
	/// </summary>
	public class CertificateInfo
	{
		[JsonProperty("name")]
		public string Name {get;set;} = string.Empty;

		[JsonProperty("certificateType")]
		public CertificateType CertificateType { get; set; }

		[JsonProperty("serial")]
		public string Serial { get; set; } = string.Empty;

		[JsonProperty("number")]
		public string Number { get; set; } = string.Empty;

		[JsonProperty("givenBy")]
		public string GivenBy { get; set; } = string.Empty;

		[JsonProperty("date")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime? Date { get; set; }

		[JsonProperty("docFilePath")]
		public string DocFilePath { get; set; }

		/// <summary>
		/// Maps a certificate type to its default title. isMale only affects Adoption, where true
		/// gives the son-adoption wording and false the daughter-adoption wording. Any type not
		/// listed returns null.
		/// </summary>
		public static string GetDefaultDocumentName(CertificateType docType, bool isMale = false)
		{
			switch (docType)
			{
				case CertificateType.Birth:
					return "Свидетельство о рождении";
				case CertificateType.Adoption:
					return isMale ? "Свидетельство об усыновлении" : "Свидетельство об удочерении";
				case CertificateType.Marriage:
					return "Свидетельство о заключении брака";
				case CertificateType.Divorce:
					return "Свидетельство о расторжении брака";
				case CertificateType.DeathSpouse:
					return "Свидетельство о смерти супруга";
				case CertificateType.Legacy:
					return "Свидетельство о праве на наследство";
				default:
					return null;
			}
		}

		/// <summary>
		/// DocFilePath is not copied, so the clone's path is null even when the source has one.
		/// </summary>
		public CertificateInfo Clone()
		{
			return new CertificateInfo {
				Name = Name,
				CertificateType = CertificateType,
				Date = Date,
				Serial = Serial,
				Number = Number,
				GivenBy = GivenBy
			};
		}

		public CertificateInfo (){}
		/// <summary>
		/// isMale is left at false here, so an Adoption certificate gets the daughter-adoption
		/// title. A type with no default title leaves Name null instead of the empty-string
		/// default.
		/// </summary>
		public CertificateInfo (CertificateType docType)
		{
			Name = GetDefaultDocumentName (docType);
			CertificateType = docType;
		}
	}
}
