/*
 * Lists certificates from the current user's personal store as Certificate objects and finds one
 * by serial number. The ValidOnly setting, read when an instance is created, decides how strict
 * the filtering is. The form creates a fresh store for each call from the page.
 */
using MIRENOR.API.Interfaces.DigitalSignature;
using MIRENOR.API.Service.DigitalSignature;
using System;
using System.Security.Cryptography.X509Certificates;
using System.Linq;

namespace MIRENOR.API.Service.DigitalSignature
{
    public class CertificateStore : ICertificateStore
    {
        /// <summary>
        /// Backing field for CurrentUser. It is static, so once it is created, every instance
        /// returns the same store.
        /// </summary>
        private static CertificateStore _currentUser;
        private X509Store _x509Store;

        /// <summary>
        /// Copied from SignatureSettings when the instance is created. Since that setting is loaded
        /// lazily once per process, all instances share the same value.
        /// </summary>
        private readonly bool ValidOnly = SignatureSettings.ValidOnly;

        public CertificateStore()
        {
            // The parameterless X509Store targets the current user's personal ("My") store.
            _x509Store = new X509Store();
            _x509Store.Open(OpenFlags.OpenExistingOnly);
        }

        public ICertificateStore CurrentUser => _currentUser ?? (_currentUser = new CertificateStore());

        public System.Collections.IEnumerable GetCertificates()
        {
            var certificates = this.GetCertificatesFromStore();

            if (ValidOnly)
            {
                // With validOnly true, Find keeps only certificates whose chain also builds and
                // validates, not just those within their validity dates.
                certificates = certificates.Find(X509FindType.FindByTimeValid, DateTime.Now, validOnly: ValidOnly);
            }

            // When ValidOnly is on, a certificate must also have a private key, because otherwise
            // it cannot sign. When it is off, every certificate in the store is returned.
            foreach (X509Certificate2 cert in certificates)
                if (!ValidOnly || cert.HasPrivateKey)
                    yield return new Certificate(cert);
        }

        public ICertificate FindBySerialNum(string serialNum)
        {
            // The search uses the same ValidOnly strictness as the listing and returns the first
            // match, or null when nothing matches.
            return _x509Store.Certificates
                   .Find(X509FindType.FindBySerialNumber, serialNum, ValidOnly)
                   .Cast<X509Certificate2>()
                   .Select(t => new Certificate(t))
                   .FirstOrDefault();
        }

        private X509Certificate2Collection GetCertificatesFromStore()
        {
            return _x509Store.Certificates;
        }

    }
}
