// Stand-in for GostCryptography, the GOST algorithms over the CryptoPro CSP. Only the members the
// callers use. The GOST R 34.11-2012 (256) hash does the real work through BouncyCastle. GOST private
// keys stay in the CSP's key containers, a host program that is not on this machine: signing with one
// throws CryptographicException, as the library does when the CSP is missing.
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Crypto.Digests;

namespace GostCryptography.Gost_R3411
{
    public class Gost_R3411_2012_256_HashAlgorithm : HashAlgorithm
    {
        private readonly Gost3411_2012_256Digest _digest = new Gost3411_2012_256Digest();

        public Gost_R3411_2012_256_HashAlgorithm()
        {
            HashSizeValue = 256;
        }

        public override void Initialize()
        {
            _digest.Reset();
        }

        protected override void HashCore(byte[] array, int ibStart, int cbSize)
        {
            _digest.BlockUpdate(array, ibStart, cbSize);
        }

        protected override byte[] HashFinal()
        {
            var hash = new byte[_digest.GetDigestSize()];
            _digest.DoFinal(hash, 0);
            return hash;
        }
    }
}

namespace GostCryptography.Gost_R3410
{
    /// <summary>The GOST R 34.10-2012 (256) private key of a certificate, held by the CSP.</summary>
    public class Gost_R3410_2012_256_AsymmetricAlgorithm : AsymmetricAlgorithm
    {
        internal const string KeyOid = "1.2.643.7.1.1.1.1";
        private readonly X509Certificate2 _certificate;

        internal Gost_R3410_2012_256_AsymmetricAlgorithm(X509Certificate2 certificate)
        {
            _certificate = certificate;
            KeySizeValue = 256;
            LegalKeySizesValue = new[] { new KeySizes(256, 256, 0) };
        }

        public byte[] CreateSignature(byte[] hash)
        {
            throw new CryptographicException("The GOST key container of certificate " + _certificate.Thumbprint +
                                             " is not available: no CryptoPro CSP on this machine.");
        }
    }
}

namespace System.Security.Cryptography.X509Certificates
{
    public static class X509CertificateHelper
    {
        /// <summary>The private key of the certificate: a GOST key as its CSP algorithm, any other as the framework gives it.</summary>
        public static AsymmetricAlgorithm GetPrivateKeyAlgorithm(this X509Certificate2 certificate)
        {
            if (certificate.GetKeyAlgorithm() == GostCryptography.Gost_R3410.Gost_R3410_2012_256_AsymmetricAlgorithm.KeyOid)
            {
                return new GostCryptography.Gost_R3410.Gost_R3410_2012_256_AsymmetricAlgorithm(certificate);
            }
            return certificate.HasPrivateKey ? certificate.PrivateKey : null;
        }
    }
}
