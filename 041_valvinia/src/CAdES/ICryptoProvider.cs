using Org.BouncyCastle.Asn1.X509;
using System.Security.Cryptography.X509Certificates;

namespace CAdES
{
    /// <summary>
    /// Hash and SignHash must match DigestAlgorithm, because verifiers recompute the hash using the
    /// algorithm recorded in the signature.
    /// </summary>
    public interface ICryptoProvider
    {
        /// <summary>
        /// Возвращает хеш данных
        /// </summary>
        byte[] Hash(byte[] data);

        /// <summary>
        /// Подписывает хеш с помощью закрытого ключа сертификата
        /// </summary>
        byte[] SignHash(byte[] hash, X509Certificate2 cert);

        /// <summary>
        /// Тип алгоритма хеша (например, ГОСТ-2012-256)
        /// </summary>
        AlgorithmIdentifier DigestAlgorithm { get; }
    }
}
