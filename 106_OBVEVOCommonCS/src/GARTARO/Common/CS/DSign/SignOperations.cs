/*
 * Creates and checks detached CMS (PKCS #7) signatures with System.Security.Cryptography.Pkcs.
 * Sign returns the encoded signature bytes, and VerifySignatureCMS checks them against the same
 * content and returns the signers' certificates.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace GARTARO.Common.CS.DSign
{
    public static class SignOperations
    {
        public static byte[] Sign(X509Certificate2 certificate, byte[] content)
        {
            try
            {
                // Подписываем содержимое
                ContentInfo contentInfo = new ContentInfo(content);
                // Passing true makes the signature detached, so the encoded bytes omit the content
                // and the verifier must supply it again.
                SignedCms signedCms = new SignedCms(contentInfo, true);
                CmsSigner cmsSigner = new CmsSigner(certificate);

                signedCms.ComputeSignature(cmsSigner);

                byte[] signatures = signedCms.Encode();

                return signatures;
            }
            catch (Exception ex)
            {
                throw new Exception(@"При подписании произошла ошибка", ex);
            }
        }

        public static IList<X509Certificate2> VerifySignatureCMS(byte[] data, byte[] signatures)
        {
            ContentInfo contentInfo = new ContentInfo(data);
            SignedCms signedCms = new SignedCms(contentInfo, true);

            signedCms.Decode(signatures);
            
            // Passing true checks only the signature values, not the certificate chain; a failed
            // check throws, so the list below is built only for a valid signature.
            signedCms.CheckSignature(true);

            List<X509Certificate2> result = new List<X509Certificate2>();

            foreach (SignerInfo item in signedCms.SignerInfos)
                result.Add(item.Certificate);

            return result;
        }
    }
}
