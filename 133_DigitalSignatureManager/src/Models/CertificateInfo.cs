using System;
using CertifiateNativeLib;

namespace DigitalSignatureManager.Models
{
    /// <summary>
    /// Defines Certificate model.
    /// </summary>
    public class CertificateInfo : BaseSearch
    {
        #region Fields

        /// <summary>
        /// Every member reads through this instance, which the constructor guarantees is never
        /// null.
        /// </summary>
        private Certificate _certificate = null;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="CertificateInfo"/> class.
        /// </summary>
        /// <param name="certificate">The certificate.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        public CertificateInfo(Certificate certificate)
        {
            // A null certificate is rejected here so no member needs its own null check.
            if (certificate == null) { throw new ArgumentNullException(); }

            _certificate = certificate;
        }

        /// <summary>
        /// Gets the serial number of the certificate.
        /// </summary>
        /// <value>
        /// The serial number of the certificate.
        /// </value>
        public string SerialNumber => _certificate.SerialNumber;

        /// <summary>
        /// Gets the user name of the certificate.
        /// </summary>
        /// <value>
        /// The name of the user.
        /// </value>
        public string UserName => _certificate.UserName;

        /// <summary>
        /// Gets the name of the verification center.
        /// </summary>
        /// <value>
        /// The name of the verification center.
        /// </value>
        public string VerificationCenterName => _certificate.VerificationCenterName;

        /// <summary>
        /// Gets the valid until date for the certificate.
        /// </summary>
        /// <value>
        /// The valid until.
        /// </value>
        public DateTime ValidUntil => _certificate.ValidUntil;

        /// <summary>
        /// Opens information about the certificate in the system dialog window..
        /// </summary>
        public void DisplayInfo()
        {
            _certificate.DisplayCertificateInfo();
        }

        /// <summary>
        /// Signs filename and writes the result to the separate signname file. Both paths are
        /// passed through as given. Callers build them from the same folder, so the signature sits
        /// beside the document.
        /// </summary>
        public void SignDoc(string filename, string signname)
        {
            _certificate.Sign(filename, signname);
        }
    }
}
