/*
 * Holds file-hashing and CMS-signing helpers; Sign encodes a PKCS#7 signature over a byte array,
 * made with the certificate's private key.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace CertifiateNativeLib
{
    internal static class EncryptionUtils
    {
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
            var contentInfo = new ContentInfo(dataToSign);
            // The true argument makes the signature detached, so the encoded output omits the data
            // and verifying needs the original file.
            var signedCms = new SignedCms(contentInfo, true);
            var cmsSigner = new CmsSigner(cert);
            // Embeds the whole certificate chain in the signature.
            cmsSigner.IncludeOption = X509IncludeOption.WholeChain;
            // Records local signing time as a signed attribute.
            cmsSigner.SignedAttributes.Add(new Pkcs9SigningTime(DateTime.Now));
            signedCms.ComputeSignature(cmsSigner);

            return signedCms.Encode();
        }
    }
}
