/*
 * A modal dialog that hosts a local HTML page in WebView2 and exposes its own public methods to
 * that page's script as the host object "external". On Load the form sets up the browser and
 * navigates to the page. Script then asks for the archive path and for a JSON list of
 * certificates, shows certificate details, and ends the dialog in one of three ways. A successful
 * selection sets SelectedCertificate with DialogResult OK. Cancel and Ignore mark closing with no
 * selection or closing without signing. Each script-facing method catches its own exceptions and
 * logs them, so a failure reaches the page as a return value and not as a script error.
 */
using log4net;
using Microsoft.Web.WebView2.Core;
using Newtonsoft.Json;
using MIRENOR.API.Interfaces.DigitalSignature;
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace MIRENOR.API.Service.DigitalSignature.Forms
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public partial class DigitalServiceForm : Form
    {
        #region Fields

        /// <summary>
        /// Shared by all form instances. Messages are logged in Russian at Debug level, and
        /// failures at Error level.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(DigitalServiceForm));

        private string _sourcePath;
        private string _archivePath;
        #endregion Fields

        /// <summary>
        /// Null until SelectCertificate succeeds. The caller should read it only when DialogResult
        /// is OK.
        /// </summary>
        public ICertificate SelectedCertificate { get; private set; }

        #region Constructors
        /// <summary>
        /// Only stores the paths. Navigation waits until Load, when the window handle exists.
        /// </summary>
        public DigitalServiceForm(string sourcePath, string archivePath)
        {
            InitializeComponent();            
            _sourcePath = sourcePath;
            _archivePath = archivePath;
        }
        #endregion Constructors

        #region Methods
        /// <summary>
        /// An async void handler has no caller to pass exceptions to, so they are logged here. If
        /// setup fails, the form stays open with an empty browser.
        /// </summary>
        private async void DigitalService_Load(object sender, EventArgs e)
        {
            try
            {
                await InitializeWebView2Async();
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка инициализации WebView2", ex);
            }
        }

        /// <summary>
        /// Order matters here. CoreWebView2 is null until EnsureCoreWebView2Async completes, so the
        /// settings must come after it. The host object is registered before Source is set, so the
        /// page can reach "external" from its first load.
        /// </summary>
        public async Task InitializeWebView2Async()
        {
            // инициализируем WebView2
            CoreWebView2Environment coreWebView2Environment =
                await CoreWebView2Environment.CreateAsync(null, WebBrowserSettings.UserCacheFolder, null);

            await UCwebView2Container.EnsureCoreWebView2Async(coreWebView2Environment);

            // включаем/выключаем разные функции
            UCwebView2Container.CoreWebView2.Settings.AreDevToolsEnabled = WebBrowserSettings.WebBrowserDevToolsEnabled;
            // Browser shortcut keys follow the dev-tools flag as well, so F12 and similar keys are
            // off whenever dev tools are off.
            UCwebView2Container.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = WebBrowserSettings.WebBrowserDevToolsEnabled;
            UCwebView2Container.CoreWebView2.Settings.IsPasswordAutosaveEnabled = false;
            UCwebView2Container.CoreWebView2.Settings.IsGeneralAutofillEnabled = false;
            UCwebView2Container.CoreWebView2.Settings.IsSwipeNavigationEnabled = false;
            UCwebView2Container.CoreWebView2.IsMuted = true;
            UCwebView2Container.CoreWebView2.Settings.AreDefaultContextMenusEnabled = false;
            // Web messages are disabled because the page talks to the form only through the host
            // object.
            UCwebView2Container.CoreWebView2.Settings.IsWebMessageEnabled = false;
            UCwebView2Container.CoreWebView2.Settings.IsStatusBarEnabled = false;
            UCwebView2Container.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = false;
            UCwebView2Container.CoreWebView2.AddHostObjectToScript("external", this);
            // A relative _sourcePath is resolved against the application base directory.
            // Path.Combine returns a rooted path unchanged.
            UCwebView2Container.Source = new Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _sourcePath));
        }

        public string GetArchivePath()
        {
            _log.Debug("Получаем путь к архиву " + _archivePath);
            return _archivePath;
        }

        /// <summary>
        /// Returns a JSON array of objects that have SerialNumber, UserName, VerificationCenterName
        /// and ValidUntil, with the date formatted as yyyy-MM-dd. On any error it returns "[]", so
        /// the page shows an empty list and does not fail.
        /// </summary>
        public string GetCertificates()
        {
            try
            {
                _log.Debug($"Запрос сертификатов (validOnly={SignatureSettings.ValidOnly})...");

                var store = new CertificateStore();
                var certs = store.GetCertificates()
                    .Cast<ICertificate>()
                    .Select(c => new 
                    { 
                        c.SerialNumber,
                        c.UserName,
                        c.VerificationCenterName,
                        ValidUntil = c.ValidUntil.ToString("yyyy-MM-dd")
                    })
                    .ToList();

                var json = JsonConvert.SerializeObject(certs);
                _log.Debug($"Найдено сертификатов: {certs.Count}");

                return json;
            }
            catch (Exception e)
            {
                _log.Error("Ошибка в GetCertificates", e);
                return "[]";
            }            
        }

        /// <summary>
        /// Any exception is turned into null, so callers treat a store error the same way as a
        /// certificate that was not found.
        /// </summary>
        private ICertificate FindBySerialNum(string serialNum)
        {
            try
            {
                _log.Debug("Поиск сертификата по серийному номеру: " + serialNum);
                var store = new CertificateStore();
                var certificate = store.FindBySerialNum(serialNum);

                if (certificate == null)
                {
                    _log.Debug($"Сертификат с номером {serialNum} не найден");
                }
                else
                {
                    _log.Debug($"Сертификат {serialNum} найден: " + certificate.UserName);
                }

                return certificate;
            }
            catch (Exception e)
            {
                _log.Error("Ошибка в FindBySerialNum", e);
                return null;
            }
        }

        /// <summary>
        /// Returns true only when the certificate was found and its dialog was shown. A number that
        /// cannot be resolved, or an error, gives false.
        /// </summary>
        public bool DisplayCertificateInfo(string serialNum)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(serialNum))
                    Alert();

                _log.Debug("Запрос информации о сертификате " + serialNum);
                var certificate = FindBySerialNum(serialNum);
                if (certificate == null)
                {
                    _log.Debug($"Сертификат {serialNum} не найден");
                    return false;
                }
                
                certificate.DisplayCertificateInfo();
                return true;
            }
            catch (Exception e)
            {
                _log.Error("Ошибка в DisplayCertificateInfo", e);
                return false;
            }
        }

        /// <summary>
        /// Cancel marks that the user closed the dialog without choosing a certificate.
        /// </summary>
        public void CloseForm()
        {
            try
            {
                _log.Debug("Форма закрывается");
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
            catch (Exception e)
            {
                _log.Error("Ошибка при закрытии формы", e);
            }
        }

        /// <summary>
        /// Ignore is different from Cancel, so the caller can tell that the user chose to go on
        /// without a signature.
        /// </summary>
        public void CloseWithoutSign()
        {
            try
            {
                _log.Debug("Форма закрывается без подписи");
                this.DialogResult = DialogResult.Ignore;
                this.Close();
            }
            catch (Exception e)
            {
                _log.Error("Ошибка при закрытии формы без подписи", e);
            }
        }

        /// <summary>
        /// A blank number shows the warning and returns false, and the dialog stays open so the
        /// user can choose again.
        /// </summary>
        public bool SelectCertificate(string serialNum)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(serialNum))
                {
                    Alert();
                    _log.Debug("Сертификат не выбран");
                    return false;
                }

                _log.Debug($"Выбор сертификата с серийным номером {serialNum}");
                var certificate = FindBySerialNum(serialNum);
                if (certificate == null)
                {
                    _log.Debug($"Сертификат {serialNum} не найден");
                    return false;
                }

                // SelectedCertificate is set before the dialog closes, so it is already in place
                // when the caller sees DialogResult OK.
                SelectedCertificate = certificate;
                this.DialogResult = DialogResult.OK;
                this.Close();
                return true;
            }
            catch (Exception e)
            {
                _log.Error("Ошибка в SelectCertificate", e);
                return false;
            }   
        }

        /// <summary>
        /// The form is passed as the owner, so the warning opens over the dialog.
        /// </summary>
        private void Alert()
        {
            MessageBox.Show(this, "Не выбран сертификат подписи", "Внимание", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// base.Dispose also disposes child controls, which includes the WebView2 container.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }
        #endregion Methods
    }
}
