/*
 * Turns X.509 certificates into CertificateInfo display records. The collection overload maps only
 * the first certificate and returns null when the collection is empty. The single-certificate
 * overload copies the subject and issuer simple names, the validity dates as day.month.year text,
 * the serial number, and the INN read from the subject, with a null INN becoming an empty string.
 */
using System.Security.Cryptography.X509Certificates;
using MIRENOR.App.Core.Certificates;
using MIRENOR.App.Domain;

namespace MIRENOR.App.Mappers
{
    internal static class CertificateInfoMapper
    {
        public static CertificateInfo MapFromX509Certificate2Collection(X509Certificate2Collection certificates)
        {
            if (certificates.Count > 0)
            {
                return MapFromX509Certificate2(certificates[0]);
            }
            return null;
        }
        public static CertificateInfo MapFromX509Certificate2(X509Certificate2 cert)
        {
            return new CertificateInfo()
            {
                UserName = cert.GetNameInfo(X509NameType.SimpleName, false),
                VerificationCenterName = cert.GetNameInfo(X509NameType.SimpleName, true),
                ValidDateStart = cert.NotBefore.ToString("dd.MM.yyyy"),
                ValidDateFinish = cert.NotAfter.ToString("dd.MM.yyyy"),
                SerialNumber = cert.SerialNumber,
                INN = CertificatesWorker.GetInnFromCertificateSubject(cert.Subject) ?? ""
            };
        }
    }
}
