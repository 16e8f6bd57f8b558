/*
 * Reads the current user's personal certificate store, which it opens on construction without
 * write access and closes in Dispose. It lists certificates as CertificateInfo and can show
 * matches by serial number in the system viewer. When validOnly is set, both paths ask Find for
 * valid certificates only, and the listing also skips any certificate without a private key.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;
using App.Procedures;

namespace DebtorAccounts
{
    internal class CertificateStoreReader : IDisposable
    {
        private readonly X509Store store;
        private readonly bool validOnly;

        public CertificateStoreReader(bool isValidOnly = true)
        {
            validOnly = isValidOnly;
            store = new X509Store();
            store.Open(OpenFlags.OpenExistingOnly);
        }

        public void ShowCertificatesBySerial(string serialNumber, IntPtr ownerHandle)
        {
            // Every certificate with this serial number opens its own modal viewer, parented to
            // ownerHandle, one after another.
            var certs = store.Certificates.Find(
                X509FindType.FindBySerialNumber,
                serialNumber,
                validOnly);
            foreach (var certificate in certs)
            {
                X509Certificate2UI.DisplayCertificate(certificate, ownerHandle);
            }
        }

        public IEnumerable<CertificateInfo> Certificates
        {
            get 
            {
                var certs = store.Certificates;
                if (validOnly)
                {
                    // Passing true to Find also drops certificates that fail chain validation, on
                    // top of those outside their validity period at local time.
                    certs = certs.Find(X509FindType.FindByTimeValid, DateTime.Now, validOnly);
                }
                foreach (X509Certificate2 certificate in certs)
                {
                    // When validOnly is false, certificates without a private key are listed too.
                    if (validOnly && !certificate.HasPrivateKey)
                    {
                        continue;
                    }
                    yield return new CertificateInfo(certificate);
                }
            }
        }

        public void Dispose()
        {
            store.Dispose();
        }
    }
}
