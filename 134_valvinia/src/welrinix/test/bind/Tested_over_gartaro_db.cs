/*
 * Signs base64 file content with a certificate from the current user's personal store and shows
 * certificates in the platform dialog. Both operations find the certificate by exact string
 * equality on its thumbprint, opening a fresh read-only store that is closed when done. The
 * injected marker records every signing call and, separately, every failed one.
 */
namespace valvinia.welrinix.test.bind
{
    using System;
    using System.Security.Cryptography.Pkcs;
    using System.Security.Cryptography.X509Certificates;
    using System.Threading.Tasks;
    using valvinia.db;
    using valvinia.mod.welrinix.bind_gartaro;
    using valvinia.mod.bind_gartaro;
    using IМетоды = valvinia.mod.welrinix.bind_gartaro.IМетоды;

    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable
    {
        /// <summary>
        /// 24-hour time, e.g. "14:05".
        /// </summary>
        private const string TimeFormat = "HH:mm";
        private const string DateFormat = "dd.MM.yyyy";

        protected IConnection m_connection;

        private readonly IDocumentGenerator _documentGenerator;
        private readonly IAddressProvider _addressProvider;
        private readonly IFunctionMarker _functionMarker;

        /// <summary>
        /// Both c and d return the same connection object, so replacing m_connection changes both
        /// views at once.
        /// </summary>
        private IConnection c => m_connection;
        private IDialect d => m_connection;

        public Tested_over_gartaro_db(
            IConnection connection,
            IDocumentGenerator documentGenerator,
            IAddressProvider addressProvider,
            IFunctionMarker functionMarker
        )
        {
            m_connection = connection;
            _documentGenerator = documentGenerator;
            _addressProvider = addressProvider;
            _functionMarker = functionMarker;
        }

        public void Dispose()
        {
        }
        
        /// <summary>
        /// The caller owns the opened store and must dispose it; both callers do so with using.
        /// </summary>
        private X509Store GetCertificateStore()
        {
            var certStore = new X509Store(StoreName.My, StoreLocation.CurrentUser);

            certStore.Open(OpenFlags.ReadOnly);

            return certStore;
        }

        public virtual void ShowCertificate(string thumbprint)
        {
            // The task is not awaited, so this returns before the dialog closes and exceptions
            // inside it never reach the caller.
            Task.Run(() =>
            {
                X509Certificate2 certificate = null;

                using (X509Store certStore = GetCertificateStore())
                {
                    foreach (var certificateInfo in certStore.Certificates)
                    {
                        if (certificateInfo.Thumbprint == thumbprint)
                        {
                            certificate = certificateInfo;

                            break;
                        }
                    }
                }

                var _ = certificate.RawData;

                X509Certificate2UI.DisplayCertificate(certificate);

                // Releases the certificate's resources once the dialog has closed.
                certificate.Reset();
            });
        }

        public virtual torlavan.models.dosign.SignatureResult DoSigning(torlavan.models.dosign.FileInfo fileInfo)
        {
            _functionMarker.Mark(MarkType.DoSigning);

            using (X509Store certStore = GetCertificateStore())
            {
                try
                {
                    X509Certificate2Collection certificateCollection = certStore.Certificates;
                    X509Certificate2 certificate = null;

                    foreach (X509Certificate2 certificateInfo in certificateCollection)
                    {
                        if (certificateInfo.Thumbprint == fileInfo.Thumbprint)
                        {
                            certificate = certificateInfo;

                            break;
                        }
                    }

                    // The lookup is checked before validation; a null certificate would otherwise
                    // reach the validator, and any non-null validation result rejects the
                    // certificate.
                    if (certificate == null)
                    {
                        throw new Exception("DoSigning: сертификат " + fileInfo.Thumbprint + " не найден.");
                    }
                    else if (GetCertificateValidationError(certificate) != null)
                    {
                        throw new Exception("DoSigning: сетрификат " + fileInfo.Thumbprint + " не валиден.");
                    }

                    // The true flag makes the signature detached: the encoded result holds no
                    // content, so a verifier needs the original bytes. Bad base64 throws here and
                    // passes through the catch.
                    var signedCms = new SignedCms(new ContentInfo(Convert.FromBase64String(fileInfo.file_content)), true);
                    var cmsSigner = new CmsSigner(certificate);

                    signedCms.ComputeSignature(cmsSigner);

                    return new torlavan.models.dosign.SignatureResult()
                    {
                        Signature = Convert.ToBase64String(signedCms.Encode())
                    };
                }
                catch
                {
                    // A failed signing is counted apart from the signing itself.
                    _functionMarker.Mark(MarkType.SignError);

                    // A bare throw rethrows with the original stack trace after the error is
                    // marked.
                    throw;
                }
            }
        }
    }
}
