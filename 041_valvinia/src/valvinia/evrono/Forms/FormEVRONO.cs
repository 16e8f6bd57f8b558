/*
 * Shows a local HTML page from the phtml folder in a WebView2 control in import or export mode and
 * links it to the host. The host sends the page data with PostMessege as {name, data} JSON web
 * messages; the page's messages come back through MessageReceived and are run on the UI thread by
 * the handlers registered with AddListener under the same name. Callers construct the form, may
 * set the XML path and form data, and then call Init, which starts the asynchronous browser setup
 * and navigation. Each instance gets its own browser data folder, which Dispose removes together
 * with the page handler and the event subscriptions. A loading panel covers the browser while a
 * page loads.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Web.WebView2.WinForms;
using log4net;
using System.Collections.Generic;
using Microsoft.Web.WebView2.Core;
using Newtonsoft.Json;
using evrono.Classes.Helpers;
using System.Drawing;
using valvinia.evrono.Models;
using valvinia.evrono.Classes;
using valvinia.mod.evrono;
using valvinia.evrono.Interfaces;
using valvinia.evrono;

namespace valvinia.evrono.Forms
{

    [Serializable]
    public class FormEVRONO : Form
    {
        //Код операции. 0 - Загрузка, 1 - Выгрузка
        public const ushort CMDImport = 0;
        public const ushort CMDExport = 1;

        private static readonly ILog _log = LogManager.GetLogger(typeof(FormEVRONO));

        //Данные с формы АБЭДО для импорта в LORDATEC
        private string dataForm = null;

        //Операция
        private ushort cmd;

        //Связь с LORDATEC
        private IMethod Связь_с_LORDATEC;

        private string XML = "";

        private string XMLFullFilePath = "";

        private string appDirectory = "";

        // Свойства
        private event DataEvent data;

        /// <summary>
        /// Roaming AppData combined with USER_CACHE_FOLDER and a tick count gives the per-instance
        /// _userDataDir.
        /// </summary>
        private readonly string _appdata = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        private string _userDataDir; // фактический каталог для текущего CoreWebView2
        private const string USER_CACHE_FOLDER = "EvvoTo\\AMA\\WebView2_Cache\\";

        // -------- loading UI / JS binding ----------
        private Panel loadingPanel;
        private Label loadingLabel;

        /// <summary>
        /// Captured in Init; MessageReceived posts listener calls through it. If Init runs where
        /// SynchronizationContext.Current is null, the Post in MessageReceived throws.
        /// </summary>
        private SynchronizationContext stc;

        //Подписчики на ответы ВебВью2
        private Dictionary<string, List<Action<object>>> listeners = new Dictionary<string, List<Action<object>>>();

        private CoreWebView2Environment environment = null;

        private BrowserPageHandler pageHandler;

        private System.ComponentModel.IContainer components = null;
        private Microsoft.Web.WebView2.WinForms.WebView2 webView2;
        private FolderBrowserDialog folderBrowserDialog1;
        private Button btnGetData;

        public FormEVRONO(ushort oper, IMethod Связь_с_LORDATEC, DataEvent data, bool isLoad)
        {
            this.Связь_с_LORDATEC = Связь_с_LORDATEC;
            this.data = data;

            this.appDirectory = AppDomain.CurrentDomain.BaseDirectory;

            XMLFullFilePath = "";

            cmd = oper;

            InitializeComponent();

            this.btnGetData.Visible = false;

            if (oper == CMDImport)
            {
                if (!string.IsNullOrEmpty(XMLFullFilePath))
                    if (File.Exists(XMLFullFilePath))
                    {
                        XML = File.ReadAllText(XMLFullFilePath);
                    }
            }

        }


        // Инициализация
        public void Init()
        {
            // Must run on the UI thread so that listener callbacks are marshalled back to it.
            stc = SynchronizationContext.Current;

            // InitializeAsync is async void, so Init returns at its first await and the browser is
            // not ready yet when Init returns.
            InitializeAsync(cmd);
        }

        // Метод для установки пути
        public void SetXMLPath(string filePath)
        {
            // Takes effect only if called before Init, because InitializeAsync passes the current
            // value to BrowserPageHandler.
            XMLFullFilePath = filePath;
        }

        // Метод для установки текущих данных формы
        public void SetFormData(string data)
        {
            // Stored for btnGetData_Click, which passes it to the DataEvent supplied in the
            // constructor.
            dataForm = data;
        }

        // Подписка на сообщения
        public void AddListener(string name, Action<object> func)
        {
            _log.Debug("Add listener " + name);

            // Several handlers may share a name and run in the order they were added; the same
            // delegate added twice runs twice. Nothing removes them.
            if (!listeners.ContainsKey(name))
            {
                listeners.Add(name, new List<Action<object>>());
            }

            listeners[name].Add(func);
        }

        // Событие Loaded для дочернего окна (вызывть при загрузке страницы)
        private void WebviewLoaded(object sender, CoreWebView2InitializationCompletedEventArgs args)
        {
            webView2.CoreWebView2.CookieManager.DeleteAllCookies();
        }

        private void PanelLoadStart()
        {
            // The panel fills the form and carries a centred label; the navigation events toggle
            // it together with the browser's visibility.
            loadingPanel = new Panel
            {
                Dock = DockStyle.Fill,
                BackColor = Color.FromArgb(240, 240, 240)
            };

            loadingLabel = new Label
            {
                Text = "Загрузка страницы...",
                Dock = DockStyle.Fill,
                TextAlign = ContentAlignment.MiddleCenter,
                Font = new Font("Segoe UI", 12)
            };

            // сложить в панель, чтобы метка была по центру
            loadingPanel.Controls.Add(loadingLabel);

            loadingPanel.Visible = true;

            this.Controls.Add(loadingPanel);
        }

        //Инициализируем WebView2 browser
        private async void InitializeAsync(ushort Operation)
        {
            _log.Info("evrono initasync start");

            //Стартовая заставка
            PanelLoadStart();

            // Окно вебвью выводим на первый план и скрываем до окончания загрузки
            webView2.BringToFront();
            // Stays hidden until NavigationCompleted shows it, so the loading panel is seen first.
            webView2.Visible = false;

            string htmlDirectory = Path.Combine(appDirectory, "phtml");

            // --- Явные и уникальные пути (без неявных fallback-ов) ---
            // Отдельная папка пользовательских данных для этого экземпляра
            var options = new CoreWebView2EnvironmentOptions(
                additionalBrowserArguments:
                    string.Join(" ", new[] {
                          "--disable-features=msSmartScreenProtection,DownloadWarnings"
                      }.Where(s => !string.IsNullOrWhiteSpace(s)))
            );

            // Генерируем уникальное имя с датой и временем
            string dateTimeStr = DateTime.Now.Ticks.ToString();

            // Ticks make a new folder for every initialization, so cookies and cache are not
            // shared between instances; DisposeWebBrowser deletes it.
            _userDataDir = Path.Combine(_appdata, USER_CACHE_FOLDER, dateTimeStr);

            _log.Info($"evrono CoreWebView2Environment, path: '{_userDataDir}'");

            environment = await CoreWebView2Environment.CreateAsync(null, _userDataDir, options);
            _log.Info("evrono CoreWebView2Environment set");

            // CoreWebView2 is null until this completes, and every setting and subscription below
            // depends on it.
            await webView2.EnsureCoreWebView2Async(environment);
            _log.Info("evrono CoreWebView2Environment done");

            webView2.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = false;
            webView2.CoreWebView2.Settings.AreHostObjectsAllowed = false;
            // Web messages carry both directions of the page bridge: PostMessege sends and
            // MessageReceived receives.
            webView2.CoreWebView2.Settings.IsWebMessageEnabled = true;
            webView2.CoreWebView2.Settings.IsStatusBarEnabled = false;
            webView2.CoreWebView2.Settings.AreDefaultContextMenusEnabled = false;

            _log.Debug($"evrono html folder: {htmlDirectory}");
            // Pages can load files from htmlDirectory under this virtual host name; the first
            // navigation below instead uses a file URL into the same folder.
            webView2.CoreWebView2.SetVirtualHostNameToFolderMapping(
                "abrd.test",
                htmlDirectory,
                CoreWebView2HostResourceAccessKind.Allow
            );

            // add a ObjectForScripting
            pageHandler = new BrowserPageHandler(XMLFullFilePath, Связь_с_LORDATEC);
            pageHandler.SetWebView(webView2.CoreWebView2, htmlDirectory, this);

            webView2.CoreWebView2.AddHostObjectToScript("netHandler", pageHandler);

            webView2.CoreWebView2.WebMessageReceived += MessageReceived;

            webView2.CoreWebView2.DownloadStarting += webView2_DownloadStarting;

            webView2.NavigationStarting += webView2_NavigationStarting;// запуск панели загрузки
            webView2.NavigationCompleted += webView2_NavigationCompleted;// скрытие панели загрузки

            // The query string selects the page's mode. An operation other than CMDImport or
            // CMDExport navigates with no query at all.
            string fileLocation = $"file:///{htmlDirectory}\\abrd\\index.html";

            switch (Operation)
            {
                case CMDImport:
                    fileLocation += "?proc=import";
                    break;
                case CMDExport:
                    // Sender and procedure data are serialized to JSON and URL-encoded so they fit
                    // in the query string.
                    string sender = WebUtility.UrlEncode(JsonConvert.SerializeObject(PAUData.GetSenderItem(Связь_с_LORDATEC)));
                    string procedure = WebUtility.UrlEncode(JsonConvert.SerializeObject(PAUData.GetProcedureItem(Связь_с_LORDATEC)));

                    fileLocation += $"?proc=export&procedure={procedure}&sender={sender}";
                    break;
            }

            _log.Info("start navigate webview2");
            webView2.CoreWebView2.Navigate(fileLocation);
        }

        private void webView2_DownloadStarting(object sender, CoreWebView2DownloadStartingEventArgs e)
        {
        }

        private void webView2_NavigationStarting(object sender, Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs e)
        {
            // показать лоадер перед навигацией
            loadingPanel.Visible = true;
            webView2.Visible = false;
        }

        private void webView2_NavigationCompleted(object sender, Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs e)
        {
            // скрыть лоадер после загрузки
            loadingPanel.Visible = false;
            webView2.Visible = true;
            webView2.BringToFront();

        }

        // Добавить данные в запрос к окну
        public void PostMessege(string name, object data)
        {
            _log.Debug($"Post data for {name}");

            // Drops the message, with a log entry, before EnsureCoreWebView2Async has finished or
            // after DisposeWebBrowser has cleared webView2.
            if (webView2?.CoreWebView2 == null)
            {
                _log.Error("WebView2 is not initialized");
                return;
            }

            var pm = new PostMessage
            {
                name = name,
                data = data
            };
            string json = JsonConvert.SerializeObject(pm);

            webView2.CoreWebView2.PostWebMessageAsJson(json);
        }

        // Событие отработки пинка окну
        private void MessageReceived(object sender, CoreWebView2WebMessageReceivedEventArgs args)
        {
            _log.Debug($"Received message: {args.WebMessageAsJson}");
            // Expects the same {name, data} shape that PostMessege sends. Names are matched
            // case-sensitively, and JSON that cannot be deserialized into PostMessage throws here.
            var pm = JsonConvert.DeserializeObject<PostMessage>(args.WebMessageAsJson);
            if (pm?.name != null && listeners.ContainsKey(pm.name))
            {
                _log.Debug($"Get data for {pm.name}");
                // Отправка данных в соответствующие слушатели
                stc.Post(_ =>
                {
                    // The handler list is read when the posted callback runs, so handlers added
                    // between receipt and dispatch are included.
                    foreach (var func in listeners[pm.name])
                    {
                        func(pm.data);
                    }
                }, null);
            }
            else
            {
                _log.Warn($"No listener found for message name: {pm?.name}");
            }
        }


        private void btnGetData_Click(object sender, EventArgs e)
        {
            _log.Debug($"Save data to PAU");
            // Without data set through SetFormData, a message box is shown and the DataEvent is
            // not raised.
            if (dataForm != null)
            {
                data?.Invoke(dataForm);
            }
            else
            {
                MessageBox.Show("Данные для импорта отсутствуют!", "Учесть", MessageBoxButtons.OK);
            }
        }

        #region Dispose code


        protected override void Dispose(bool disposing)
        {
            // === 1) освобождаем WebView и связанные ресурсы ===
            // (делает WebView полностью освобождённой)
            DisposeWebBrowser();

            // === 2) стандартный Dispose ===
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Teardown order: unsubscribe, remove the script object, dispose the page handler, dispose
        /// the control, then delete the data folder. Every exception is swallowed, so Dispose
        /// always goes on, and a failed folder delete leaves the folder in place.
        /// </summary>
        private void DisposeWebBrowser()
        {           
            try
            {
                if (webView2 != null)
                {
                    if (webView2.CoreWebView2 != null)
                    {
                        // отписка от событий (если были подписки, т.е. add +=)
                        webView2.CoreWebView2.NavigationCompleted -= webView2_NavigationCompleted;
                        webView2.CoreWebView2.NavigationStarting -= webView2_NavigationStarting;
                        webView2.CoreWebView2.WebMessageReceived -= MessageReceived;
                        webView2.CoreWebView2.DownloadStarting -= webView2_DownloadStarting;

                        // удаление COM-объекта из JS — optional. Если добавляли:
                        try { webView2.CoreWebView2.RemoveHostObjectFromScript("netHandler"); } catch { }
                    }

                    if (pageHandler != null)
                    {
                        pageHandler.Dispose();
                        pageHandler = null;
                    }

                    // Сбросим ссылку на environment
                    if (environment != null)
                        environment = null;

                    // Dispose WebView2 (WinForms control)
                    webView2.Dispose();

                    // With webView2 null, a second Dispose skips the whole teardown.
                    webView2 = null;

                    if (!string.IsNullOrEmpty(_userDataDir) && Directory.Exists(_userDataDir))
                    {
                        try
                        {
                            Directory.Delete(_userDataDir, recursive: true);
                        }
                        catch
                        {

                        }
                    }
                }
            }
            catch
            {
            }
        }

        private void FormEVRONO_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (cmd == CMDExport)
            {
                DialogResult dr = MessageBox.Show("Закрыть форму?", "АБЭДО", MessageBoxButtons.YesNo);
                // Only export mode asks for confirmation; answering No cancels the close and the
                // form stays open.
                e.Cancel = dr == DialogResult.No;
            }
        }

        // Бесконечное время жизни объекта при удаленном доступе
        public override object InitializeLifetimeService()
        {
            return null;
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEVRONO));
            this.webView2 = new Microsoft.Web.WebView2.WinForms.WebView2();
            this.folderBrowserDialog1 = new FolderBrowserDialog();
            this.btnGetData = new Button();
            ((System.ComponentModel.ISupportInitialize)(this.webView2)).BeginInit();
            this.SuspendLayout();
            // 
            // webView2
            // 
            this.webView2.AllowExternalDrop = true;
            this.webView2.CreationProperties = null;
            this.webView2.DefaultBackgroundColor = Color.White;
            this.webView2.Dock = DockStyle.Top;
            this.webView2.Location = new Point(3, 3);
            this.webView2.Name = "webView2";
            this.webView2.Padding = new Padding(3);
            this.webView2.Size = new Size(1023, 616);
            this.webView2.TabIndex = 1;
            this.webView2.ZoomFactor = 1D;
            // 
            // btnGetData
            // 
            this.btnGetData.BackColor = Color.Brown;
            this.btnGetData.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.btnGetData.ForeColor = SystemColors.HighlightText;
            this.btnGetData.Location = new Point(15, 625);
            this.btnGetData.Name = "btnGetData";
            this.btnGetData.Size = new Size(105, 35);
            this.btnGetData.TabIndex = 2;
            this.btnGetData.Text = "Учесть";
            this.btnGetData.UseVisualStyleBackColor = false;
            this.btnGetData.Visible = false;
            this.btnGetData.Click += new EventHandler(this.btnGetData_Click);
            // 
            // FormEVRONO
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(1029, 666);
            this.Controls.Add(this.btnGetData);
            this.Controls.Add(this.webView2);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "FormEVRONO";
            this.Padding = new Padding(3);
            this.ShowInTaskbar = false;
            this.Text = "АБЭДО";
            this.FormClosing += new FormClosingEventHandler(this.FormEVRONO_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.webView2)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
