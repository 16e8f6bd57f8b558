/*
 * Contracts for a certificate store and its certificates. A certificate reports its serial number,
 * owner, centre name and expiry, and can sign a file. A store exposes a current-user store of the
 * same type and finds certificates by serial number.
 */
using System.Collections;
using System.Security.Cryptography.X509Certificates;
namespace MIRENOR.API.Interfaces.DigitalSignature
{
    public interface ICertificateStore
    {
        ICertificateStore CurrentUser { get; }

        /// <summary>
        /// Returns a non-generic IEnumerable, so callers must cast each item.
        /// </summary>
        IEnumerable GetCertificates();
        ICertificate FindBySerialNum(string serialNum);
    }

    public interface ICertificate
    {
        string SerialNumber { get; }
        string UserName { get; }
        string VerificationCenterName { get; }
        System.DateTime ValidUntil { get; }

        void DisplayCertificateInfo();
        void Sign(string filename, string signname);
        void SignBy(string filename, string signname, X509Certificate2 cert);
    }
}
