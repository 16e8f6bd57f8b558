/*
 * Wraps an X509 certificate and signs files with it. At construction it copies the subject and
 * issuer simple names, the expiry and the serial number into properties with private setters. Sign
 * and the static SignBy read the whole file into memory and pass the bytes to
 * EncryptionUtils.Sign. They then write the returned signature bytes to a separate file.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace CertifiateNativeLib
{
    public class Certificate
    {
        private readonly X509Certificate2 _x509;

        public Certificate(X509Certificate2 cert)
        {
            _x509 = cert;

            FillCertificateData(cert);
        }

        public string SerialNumber { get; private set; }

        public string UserName { get; private set; }

        public string VerificationCenterName { get; private set; }

        public DateTime ValidUntil { get; private set; }

        public void DisplayCertificateInfo()
        {
            X509Certificate2UI.DisplayCertificate(_x509);
        }

        public void Sign(string filename, string signname)
        {
            SignBy(filename, signname, _x509);
        }

        public static void SignBy(string filename, string signname,
            X509Certificate2 cert)
        {
            // The signing needs the certificate's private key.
            var sign = EncryptionUtils.Sign(File.ReadAllBytes(filename), cert);
            File.WriteAllBytes(signname, sign);
        }

        private void FillCertificateData(X509Certificate2 cert)
        {
            // Passing false selects the subject's name.
            UserName = cert.GetNameInfo(X509NameType.SimpleName, false);

            // Passing true selects the issuer's name, the authority that issued the certificate.
            VerificationCenterName = cert.GetNameInfo(X509NameType.SimpleName, true);

            ValidUntil = cert.NotAfter;

            SerialNumber = cert.SerialNumber;
        }
    }
}
