/*
 * A dialog hosts a local HTML page in WebView2 and gives itself to that page's script as the host
 * object "external", which is why the class is COM-visible with a dual interface. The page drives
 * the form by calling its public methods: it reads the archive path, gets the certificate list as
 * JSON, opens certificate details and finally picks a certificate or closes. Each certificate
 * lookup opens a new CertificateStore. The caller learns the outcome from DialogResult: OK with
 * SelectedCertificate set, Cancel, or Ignore for closing without signing.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;
using Microsoft.Web.WebView2.Core;
using Newtonsoft.Json;

namespace MIRENOR.API.Service.DigitalSignature.Forms;

/// <summary>
/// Форма подписи файла
/// </summary>
[ComVisible(true)]
[ClassInterface(ClassInterfaceType.AutoDual)]
public partial class DigitalServiceForm : Form
{
    /// <summary>
    /// One logger shared by every instance of the form.
    /// </summary>
    private static readonly ILog _log = LogManager.GetLogger(typeof(DigitalServiceForm));

    /// <summary>
    /// Page path relative to the application's base directory, resolved in InitializeWebView2Async.
    /// </summary>
    private string _sourcePath;

    /// <summary>
    /// Only handed back to the page through GetArchivePath.
    /// </summary>
    private string _archivePath;

    /// <summary>
    /// Appended verbatim to the page URI, so it must carry its own leading "?"; the default empty
    /// string leaves the URI unchanged.
    /// </summary>
    private string _query;

    /// <summary>
    /// Выбранный сертификат
    /// </summary>
    public Interfaces.DigitalSignature.ICertificate SelectedCertificate { get; private set; }

    /// <summary>
    /// Конструктор
    /// </summary>
    public DigitalServiceForm(string sourcePath, string archivePath, string query = "")
    {
        // This also wires the Load handler, which starts WebView2 only when the form is shown, so
        // the fields below are set by then.
        InitializeComponent();
        _sourcePath = sourcePath;
        _archivePath = archivePath;
        _query = query;
    }

    /// <summary>
    /// This is async void, so an exception while starting WebView2 is caught and logged here.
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
    /// Асинхронная инициализация формы
    /// </summary>
    public async Task InitializeWebView2Async()
    {
        // A null first argument uses the installed WebView2 runtime; the user data folder comes
        // from WebBrowserSettings.UserCacheFolder.
        var env = await CoreWebView2Environment.CreateAsync(null, WebBrowserSettings.UserCacheFolder);
        // CoreWebView2 stays null until this completes, so every setting below has to come after
        // it.
        await UCwebView2Container.EnsureCoreWebView2Async(env);

        UCwebView2Container.CoreWebView2.Settings.AreDevToolsEnabled = WebBrowserSettings.WebBrowserDevToolsEnabled;
        // Accelerator keys follow the dev-tools flag, so shortcuts such as F12 are on or off
        // together with dev tools.
        UCwebView2Container.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = WebBrowserSettings.WebBrowserDevToolsEnabled;
        UCwebView2Container.CoreWebView2.Settings.IsPasswordAutosaveEnabled = false;
        UCwebView2Container.CoreWebView2.Settings.IsGeneralAutofillEnabled = false;
        UCwebView2Container.CoreWebView2.Settings.IsSwipeNavigationEnabled = false;
        UCwebView2Container.CoreWebView2.IsMuted = true;
        UCwebView2Container.CoreWebView2.Settings.AreDefaultContextMenusEnabled = false;
        // With web messages off, the page can reach the form only through the host object added
        // below.
        UCwebView2Container.CoreWebView2.Settings.IsWebMessageEnabled = false;
        UCwebView2Container.CoreWebView2.Settings.IsStatusBarEnabled = false;
        UCwebView2Container.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = false;

        // Registered before Source is set so that script on the first load can already call
        // chrome.webview.hostObjects.external.
        UCwebView2Container.CoreWebView2.AddHostObjectToScript("external", this);
        // Example: base "C:\App\" and "html\sign.html" give "C:\App\html\sign.html"; an absolute
        // _sourcePath is kept as it is.
        var sourceUri = new Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _sourcePath));
        UCwebView2Container.Source = new Uri(sourceUri?.ToString() + _query);
    }

    /// <summary>
    /// Получить путь к архиву
    /// </summary>
    /// <returns></returns>
    public string GetArchivePath()
    {
        _log.Debug($"Получаем путь к архиву {_archivePath}");
        return _archivePath;
    }

    /// <summary>
    /// Получить список доступных сертификатов (для всех пользователей)
    /// </summary>
    /// <returns></returns>
    public string GetCertificates()
    {
        try
        {
            _log.Debug($"Запрос сертификатов (validOnly={SignatureSettings.ValidOnly})...");

            var certificateStore = new CertificateStore();
            // The cast is needed because the store returns a non-generic IEnumerable; the
            // lower-case property names and the year-month-day date format are what the page
            // reads.
            var result = certificateStore.GetCertificates()
                .Cast<Interfaces.DigitalSignature.ICertificate>()
                .Select(c => new
                {
                    serialNum = c.SerialNumber,
                    name = c.UserName,
                    department = c.VerificationCenterName,
                    validUntil = c.ValidUntil.ToString("yyyy-MM-dd")
                }).ToList();

            var json = JsonConvert.SerializeObject(result);

            _log.Debug($"Найдено сертификатов: {result.Count}");
            return json;
        }
        catch (Exception ex)
        {
            _log.Error("Ошибка в GetCertificates", ex);
            // On any failure the page receives an empty JSON array and shows no certificates
            // instead of getting a script error.
            return "[]";
        }
    }

    /// <summary>
    /// Ищет сертификат по серийному номеру
    /// </summary>
    /// <param name="serialNum"></param>
    /// <returns></returns>
    private Interfaces.DigitalSignature.ICertificate FindBySerialNum(string serialNum)
    {
        try
        {
            _log.Debug($"Поиск сертификата по серийному номеру: {serialNum}");
            var certificateStore = new CertificateStore();
            var cert = certificateStore.FindBySerialNum(serialNum);

            if (cert == null)
                _log.Debug($"Сертификат с номером {serialNum} не найден");
            else
                _log.Debug($"Сертификат {serialNum} найден: {cert.UserName}");

            // Null means not found; callers treat it as a plain false result.
            return cert;
        }
        catch (Exception ex)
        {
            _log.Error("Ошибка в FindBySerialNum", ex);
            // Exceptions become null here, so callers cannot tell a store failure from a missing
            // certificate.
            return null;
        }
    }

    /// <summary>
    /// Вывод информации о сертификате на форму
    /// </summary>
    /// <param name="serialNum"></param>
    /// <returns></returns>
    public bool DisplayCertificateInfo(string serialNum)
    {
        try
        {
            if (string.IsNullOrWhiteSpace(serialNum))
                Alert();

            _log.Debug($"Запрос информации о сертификате {serialNum}");

            var cert = FindBySerialNum(serialNum);

            if (cert == null)
            {
                _log.Debug($"Сертификат {serialNum} не найден");
                return false;
            }

            // Shows the system certificate dialog for the found certificate.
            cert.DisplayCertificateInfo();

            return true;
        }
        catch (Exception ex)
        {
            _log.Error("Ошибка в DisplayCertificateInfo", ex);
            return false;
        }
    }

    /// <summary>
    /// Закрыть форму
    /// </summary>
    public void CloseForm()
    {
        try
        {
            _log.Debug("Форма закрывается");
            // Cancel tells the caller that the user dismissed the dialog without choosing.
            DialogResult = DialogResult.Cancel;
            Close();
        }
        catch (Exception ex)
        {
            _log.Error("Ошибка при закрытии формы", ex);
        }
    }

    /// <summary>
    /// Ignore lets the caller tell this exit apart from both Cancel and OK.
    /// </summary>
    public void CloseWithoutSign()
    {
        try
        {
            _log.Debug("Форма закрывается без подписи");
            DialogResult = DialogResult.Ignore;
            Close();
        }
        catch (Exception ex)
        {
            _log.Error("Ошибка при закрытии формы без подписи", ex);
        }
    }

    /// <summary>
    /// Выбор сертификата для подписи файла
    /// </summary>
    /// <param name="serialNum"></param>
    /// <returns></returns>
    public bool SelectCertificate(string serialNum)
    {
        try
        {
            // A blank serial number shows a warning and keeps the dialog open.
            if (string.IsNullOrWhiteSpace(serialNum))
            {
                Alert();
                _log.Debug("Сертификат не выбран");
                return false;
            }

            _log.Debug($"Выбор сертификата с серийным номером {serialNum}");

            var cert = FindBySerialNum(serialNum);
            if (cert == null)
            {
                _log.Debug($"Сертификат {serialNum} не найден");
                return false;
            }

            // Set before DialogResult so the caller sees the certificate as soon as ShowDialog
            // returns OK.
            SelectedCertificate = cert;
            DialogResult = DialogResult.OK;
            Close();
            return true;
        }
        catch (Exception ex)
        {
            _log.Error("Ошибка в SelectCertificate", ex);
            return false;
        }
    }

    // выводит сообщение об отсутствии сертификата
    private void Alert()
    {
        // Owned by this form so the warning stays on top of the dialog.
        MessageBox.Show(this, "Не выбран сертификат подписи", "Внимание", MessageBoxButtons.OK,
            MessageBoxIcon.Exclamation);
    }
}
