/*
 * Holds what the certificate page receives as JSON, namely the current number, the user's
 * certificates, the chosen files and the destination, under camelCase names.
 */
using App.Procedures;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.DigitalSignature.CertificateForDocs
{
	[System.Serializable]
	internal class CertificateForDocsContent
	{
		[JsonProperty("certificateNumber")]
		public string CertificateNumber { get; set; }

		[JsonProperty("userCertificates")]
		public CertificateInfo[] UserCertificates { get; set; }

		[JsonProperty("selectedFiles")]
		public string[] SelectedFiles { get; set; }

		[JsonProperty("destination")]
		public string Destination { get; set; }
		
	}
}
