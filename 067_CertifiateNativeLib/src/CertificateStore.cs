/*
 * Lists and looks up certificates in the current user's personal store (the default X509Store
 * location), wrapping each match in a Certificate. One shared instance, created on first access to
 * CurrentUser, opens the store once, and every query reads its Certificates collection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;

namespace CertifiateNativeLib
{
    public class CertificateStore
    {
        private static CertificateStore _currentUser;
        private readonly X509Store _x509Store;

        private CertificateStore()
        {
            _x509Store = new X509Store();
            // OpenExistingOnly makes opening fail instead of creating the store when it does not
            // exist.
            _x509Store.Open(OpenFlags.OpenExistingOnly);
        }

        public static CertificateStore CurrentUser =>
            _currentUser ?? (_currentUser = new CertificateStore());

        public IEnumerable GetCertificates(bool validOnly)
        {
            var certCollection = GetCertificatesFromStore();
            if (validOnly)
                certCollection = certCollection.Find(X509FindType.FindByTimeValid, DateTime.Now, true);

            foreach (X509Certificate2 cert in certCollection)
            {
                // With validOnly, a certificate must be within its validity period now, pass chain
                // validation (Find's true argument) and hold a private key; otherwise every
                // certificate is yielded.
                if (!validOnly || cert.HasPrivateKey)
                    yield return new Certificate(cert);
            }
        }

        public Certificate FindBySerialNum(string serialNum)
        {
            // Only certificates that pass validation match; returns null when none do.
            return _x509Store.Certificates.Find(X509FindType.FindBySerialNumber, serialNum, true)
                .Cast<X509Certificate2>().Select(t => new Certificate(t)).FirstOrDefault();
        }

        private X509Certificate2Collection GetCertificatesFromStore()
        {
            return _x509Store.Certificates;
        }
    }
}
