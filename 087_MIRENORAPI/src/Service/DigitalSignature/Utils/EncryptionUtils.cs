/*
 * Low-level crypto helpers. One computes the MD5 hash of a file by streaming it. The other builds
 * a detached CMS/PKCS#7 signature that the certificate wrapper writes to disk.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace MIRENOR.API.Service.DigitalSignature.Utils
{
    internal static class EncryptionUtils
    {
        /// <summary>
        /// The file is read as a stream, not loaded whole, and the result is always 16 bytes.
        /// </summary>
        internal static byte[] GetMD5HashFromFile(string filename)
        {
            using (var md5 = MD5.Create())
            {
                using (var stream = File.OpenRead(filename))
                {
                    return md5.ComputeHash(stream);
                }
            }
        }

        internal static byte[] Sign(byte[] dataToSign, X509Certificate2 cert)
        {
            // Detached means the encoded result holds only the signature and certificates, not the
            // signed data. A verifier therefore needs the original file.
            var signedCms = new SignedCms(new ContentInfo(dataToSign), detached: true);
            // WholeChain embeds the certificate chain, so a verifier does not need the
            // intermediate certificates installed.
            var signer = new CmsSigner(cert)
            {
                IncludeOption = X509IncludeOption.WholeChain
            };
            // The local signing time is added as a signed attribute, so it is covered by the
            // signature.
            signer.SignedAttributes.Add(new Pkcs9SigningTime(DateTime.Now));
            signedCms.ComputeSignature(signer);

            return signedCms.Encode();
        }
    }
}
