/*
 * Data shapes for a certificate listing: CertificateInfo holds a list of CertificateItem entries
 * plus an ignore_validation flag, and is what IМетоды.GetSigningCerts returns.
 */
using System;
using System.Collections.Generic;

namespace torlavan.models.certificate
{
    [Serializable]
    public class CertificateItem
    {
        /// <summary>
        /// Validity dates are kept as strings, so comparing them needs parsing first.
        /// </summary>
        public string TimeTo { get; set; }
        public string TimeFrom { get; set; }
        public string Subject { get; set; }
        public string Thumbprint { get; set; }
        public string Issuer { get; set; }
        public bool IsValid { get; set; }
        public string SerialNumber { get; set; }
        public string Algorithm { get; set; }
        public string AlgorithmValue { get; set; }
        public string Reason { get; set; }
    }
    [Serializable]
    public class CertificateInfo
    {
        public IList<CertificateItem> certs { get; set; }

        public bool ignore_validation { get; set; }
    }
}
