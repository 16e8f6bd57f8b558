/*
 * Wraps one X509 certificate and exposes the subject name, issuer name, expiry and serial number
 * that the signing form shows. These values are read once in the constructor. The class can also
 * show the Windows certificate dialog and write a detached signature of a file, made with this
 * certificate or with another one.
 */
using MIRENOR.API.Interfaces.DigitalSignature;
using MIRENOR.API.Service.DigitalSignature.Utils;
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace MIRENOR.API.Service.DigitalSignature
{
    public class Certificate : ICertificate
    {
        /// <summary>
        /// Kept after construction so that the dialog and the signing calls use the same
        /// certificate the displayed properties came from.
        /// </summary>
        private X509Certificate2 _x509;

        public Certificate(X509Certificate2 cert)
        {
            _x509 = cert;

            FillCertificateData(_x509);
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

        /// <summary>
        /// The whole input file is read into memory, signed through EncryptionUtils.Sign, and the
        /// encoded signature bytes are written to signname. An existing file at signname is
        /// overwritten. The signed file itself is left unchanged, because the signature is
        /// detached.
        /// </summary>
        public void SignBy(string filename, string signname, X509Certificate2 cert)
        {
            var signature = EncryptionUtils.Sign(File.ReadAllBytes(filename), cert);
            File.WriteAllBytes(signname, signature);
        }

        /// <summary>
        /// GetNameInfo with false reads the subject, which gives UserName, and with true reads the
        /// issuer, which gives VerificationCenterName. SerialNumber is the hex string that
        /// FindBySerialNum later searches for.
        /// </summary>
        private void FillCertificateData(X509Certificate2 cert)
        {
            UserName = cert.GetNameInfo(X509NameType.SimpleName, false);
            VerificationCenterName = cert.GetNameInfo(X509NameType.SimpleName, true);
            ValidUntil = cert.NotAfter;
            SerialNumber = cert.SerialNumber;
        }
    }
}
