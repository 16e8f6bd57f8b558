/*
 * Looks up a certificate by thumbprint in the current user's personal store and returns the first
 * match.
 */
using System.Security.Cryptography.X509Certificates;

namespace CAdES
{
    /// <summary>
    /// Помощник для выбора сертификата из личного хранилища текущего пользователя по отпечатку.
    /// </summary>
    public static class CertificateSelector
    {
        public static X509Certificate2 GetByThumbprint(string thumbprint)
        {
            using (X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser))
            {
                store.Open(OpenFlags.ReadOnly);
                // validOnly is false, so expired or otherwise invalid certificates are still
                // returned.
                X509Certificate2Collection certs = store.Certificates.Find(X509FindType.FindByThumbprint, thumbprint, false);
                if (certs.Count == 0)
                    throw new System.Security.Cryptography.CryptographicException("Сертификат не найден");
                return certs[0];
            }
        }
    }
}
