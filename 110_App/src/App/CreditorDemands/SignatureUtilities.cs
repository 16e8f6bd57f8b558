/*
 * Wraps SignedCms to create and check detached CMS signatures. Sign produces signature bytes for a
 * message without embedding the message. ReadSigners takes the same message plus those bytes,
 * verifies them and lists the signer certificates. Both methods are stateless.
 */
namespace App.CreditorDemands
{
    using System;
    using System.Collections.Generic;
    using System.Security.Cryptography.Pkcs;
    using System.Security.Cryptography.X509Certificates;
    using App.Resources;

    public static class SignatureUtilities
    {
        /// <summary>
        /// Создание подписанного сообщения
        /// </summary>
        /// <remarks>
        /// https://msdn.microsoft.com/en-us/library/system.security.cryptography.pkcs.signedcms(v=vs.110).aspx
        /// https://docs.microsoft.com/ru-ru/dotnet/api/system.security.cryptography.pkcs.signedcms
        /// https://msdn.microsoft.com/en-us/library/system.security.cryptography.pkcs.cmssigner(v=vs.110).aspx
        /// https://docs.microsoft.com/ru-ru/dotnet/api/system.security.cryptography.pkcs.cmssigner
        /// </remarks>
        public static byte[] Sign(X509Certificate2 cert, byte[] msg2send)
        {
            try
            {
                // Passing true makes the signature detached, so the encoded output holds only
                // signature data and the verifier must be given the original bytes separately.
                var cms = new SignedCms(new ContentInfo(msg2send), true);
                // CmsSigner needs a certificate with a private key. Any failure here, in signing
                // or in encoding is rethrown as one Exception that keeps the original as its inner
                // exception.
                var signer = new CmsSigner(cert);
                cms.ComputeSignature(signer);
                return cms.Encode();
            }
            catch (Exception exc)
            {
                throw new Exception(StringTable.CachedString868(), exc);
            }
        }

        /// <summary>
        /// Проверка подписи СМЭВ.
        /// </summary>
        public static IList<X509Certificate2> ReadSigners(byte[] msg, byte[] sign)
        {
            // The message bytes must be exactly those that were signed, because the signature
            // carries no copy of the content.
            var cms = new SignedCms(new ContentInfo(msg), true);
            cms.Decode(sign);
            // true checks the signature values only and skips certificate chain validation. A
            // mismatch throws CryptographicException rather than returning a flag.
            cms.CheckSignature(true);

            var certs = new List<X509Certificate2>();
            foreach (var si in cms.SignerInfos)
            {
                certs.Add(si.Certificate);
            }
            return certs;
        }
    }
}
