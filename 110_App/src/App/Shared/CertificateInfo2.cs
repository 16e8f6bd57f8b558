/*
 * Copies display details out of an X509 certificate into four strings that serialize to JSON under
 * camelCase names; CertificateStore yields one of these for each certificate it lists.
 */
using Newtonsoft.Json;
using System;
using System.Security.Cryptography.X509Certificates;

namespace App.Shared
{
    [Serializable]
    class CertificateInfo2
    {
        string _userName;
        string _serialNumber;
        string _untilDate;
        string _issuer;

        [JsonProperty("userName")]
        public string UserName
        {
            get => _userName;
            set => _userName = value;
        }

        [JsonProperty("serialNumber")]
        public string SerialNumber
        {
            get => _serialNumber;
            set => _serialNumber = value;
        }

        [JsonProperty("untilDate")]
        public string UntilDate
        {
            get => _untilDate;
            set => _untilDate = value;
        }

        [JsonProperty("issuer")]
        public string Issuer
        {
            get => _issuer;
            set => _issuer = value;
        }

        /// <summary>
        /// Subject and issuer both come from GetNameInfo with SimpleName, where the flag picks the
        /// issuer (true) or the subject (false). The end date is NotAfter passed through
        /// ToShortDateString, so its text follows the current culture.
        /// </summary>
        internal CertificateInfo2(X509Certificate2 certificate)
        {
            UserName = certificate.GetNameInfo(X509NameType.SimpleName, false);
            SerialNumber = certificate.SerialNumber;
            UntilDate = certificate.NotAfter.ToShortDateString();
            this.Issuer = certificate.GetNameInfo(X509NameType.SimpleName, true);
        }

        internal CertificateInfo2()
        { }
    }
}
