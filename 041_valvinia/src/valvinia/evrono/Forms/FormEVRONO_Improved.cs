/*
 * Hosts a browser control that loads a local HTML page, uses the page's query string to select one
 * of four operations, and relays messages between that page and the host application. Construction
 * only sets the window size. Loading then runs Init once, which creates the WebView2 manager,
 * wires the message, download and navigation handlers, maps the page folder to a virtual host, and
 * registers a page handler as a script object before navigating. Sign queues and managers supplied
 * before initialization are held and passed on once the page handler exists. Page messages are
 * dispatched by name to registered listeners on the UI context captured in Init.
 */
using valvinia.evrono.Classes;
using valvinia.evrono.Interfaces;
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using Microsoft.Web.WebView2.Core;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace valvinia.evrono.Forms
{
    /// <summary>
    /// Форма АБЭДО на базе WebView2: импорт, экспорт и подписание документов.
    /// </summary>
    public class FormEVRONO_Improved : Form
    {
        /// <summary>
        /// Operation codes passed to the constructor. They choose the window size, the proc value
        /// in StartPage, and whether closing can ask for confirmation (export only).
        /// </summary>
        public const ushort CMDImport = 0;
        public const ushort CMDExport = 1;
        public const ushort CMDSign = 2;
        public const ushort CMDSignManagers = 3;

        private readonly string appDirectory;
        private readonly string appUserData;
        private string dataForm;
        private readonly ushort cmd;
        private readonly IMethod Связь_с_LORDATEC;
        private readonly string htmlDirectory;
        private Panel loadingPanel;
        private Label loadingLabel;
        private SynchronizationContext stc;
        private WebView2Manager webView2Manager;
        private BrowserPageHandler pageHandler;
        /// <summary>
        /// Hold values given before the page handler exists; InitializeAsync forwards them as soon
        /// as it creates the handler.
        /// </summary>
        private List<SignRequestItem> _pendingSignQueue;
        private List<ManagerSignInfo> _pendingManagers;
        /// <summary>
        /// Guards OnLoad so initialization runs only once, even if the load event fires again.
        /// </summary>
        private bool _initStarted;

        private IContainer components;
        private Microsoft.Web.WebView2.WinForms.WebView2 webView2;
        private FolderBrowserDialog folderBrowserDialog1;
        private Button btnGetData;
        private Label labelManager;

        /// <summary>
        /// Callback from the constructor, invoked with dataForm by the Учесть button.
        /// </summary>
        private event DataEvent data;
        private string XMLFullFilePath = "";
        /// <summary>
        /// Maps a message name to its callbacks. AddListener appends, so several callbacks per name
        /// run in registration order.
        /// </summary>
        private readonly Dictionary<string, List<Action<object>>> listeners = new Dictionary<string, List<Action<object>>>();
        private string _signerInn = "";
        /// <summary>
        /// Starts true, so closing asks nothing. The page turns confirmation on and off through
        /// form_close.confirm messages, and CloseNoConfirm sets the flag back to true.
        /// </summary>
        private bool _skipCloseConfirm = true;

        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(FormEVRONO_Improved));

        /// <summary>
        /// Browser setup is deferred to OnLoad. The runtime check called here only logs its outcome
        /// and does not stop construction.
        /// </summary>
        public FormEVRONO_Improved(ushort oper, IMethod Связь_с_LORDATEC, DataEvent data, bool isLoad)
        {
            this.Связь_с_LORDATEC = Связь_с_LORDATEC;
            this.data = data;
            cmd = oper;
            appDirectory = AppDomain.CurrentDomain.BaseDirectory;
            appUserData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            htmlDirectory = Path.Combine(appDirectory, "phtml");
            InitializeComponent();
            ApplyWindowSize();
            // The button stays hidden; its click handler is the only reader of dataForm.
            btnGetData.Visible = false;
            CheckAndInitializeWebView2Async();
        }

        /// <summary>
        /// Stores the queue and, if the page handler already exists, forwards it at once, so calls
        /// made before or after initialization both take effect.
        /// </summary>
        public void SetSignQueue(List<SignRequestItem> queue)
        {
            _pendingSignQueue = queue;
            pageHandler?.SetSignQueue(queue);
        }

        public void SetManagers(List<ManagerSignInfo> managers)
        {
            _pendingManagers = managers;
            pageHandler?.SetManagers(managers);
        }

        public void SetSignerInn(string inn)
        {
            // Null becomes an empty string, which StartPage treats as having no inn parameter.
            _signerInn = (inn ?? "").Trim();
        }

        private void ApplyWindowSize()
        {
            // Export and sign get fixed sizes and keep the designer minimum. Import and manager
            // signing get 970 by 750, which is also set as the minimum size.
            switch (cmd)
            {
                case CMDExport:
                    ClientSize = new Size(900, 750);
                    return;
                case CMDSign:
                    ClientSize = new Size(1000, 650);
                    return;
            }
            ClientSize = new Size(970, 750);
            MinimumSize = new Size(970, 750);
        }

        /// <summary>
        /// Only logs whether a runtime was found. An absent runtime or a failing check does not
        /// prevent the form from continuing.
        /// </summary>
        private static void CheckAndInitializeWebView2Async()
        {
            try
            {
                _log.Info("Проверка WebView2 Runtime...");
                if (!WebView2RuntimeChecker.CheckRuntimeAvailableAsync())
                {
                    _log.Warn("WebView2 Runtime не найден");
                    return;
                }
                _log.Info("WebView2 Runtime найден, продолжаем инициализацию");
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при проверке WebView2 Runtime", ex);
            }
        }

        /// <summary>
        /// Because this handler is async void, Init catches initialization errors so they do not
        /// escape the event.
        /// </summary>
        protected override async void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (_initStarted)
            {
                return;
            }
            _initStarted = true;
            await Init();
        }

        public async Task Init()
        {
            // Captured before any handler is attached, so MessageReceived can post form changes
            // and listener calls back to this context.
            stc = SynchronizationContext.Current;
            try
            {
                await InitializeAsync(cmd);
            }
            catch (Exception ex)
            {
                _log.Error("Критическая ошибка инициализации WebView2: " + ex.Message, ex);
                ShowErrorMessage("Не удалось инициализировать браузерный компонент. Проверьте установку WebView2 Runtime.");
            }
        }

        private async Task InitializeAsync(ushort operation)
        {
            _log.Info("Начало инициализации WebView2...");
            try
            {
                // The loading panel covers the form until the navigation handlers hide it.
                PanelLoadStart("Инициализация формы...");
                webView2Manager = new WebView2Manager(appUserData);
                await webView2Manager.InitializeAsync(webView2, operation);
                string runtimeVersion = webView2Manager.GetRuntimeVersion();
                _log.Info("WebView2 Runtime версия: " + runtimeVersion);

                // Handlers are attached before navigation so that messages and navigation events
                // from the first page load are received.
                SetupWebView2Handlers();
                SetupVirtualHostMapping();

                // XMLFullFilePath is read here, so SetXMLPath only affects the page handler if it
                // is called before initialization.
                pageHandler = new BrowserPageHandler(XMLFullFilePath, Связь_с_LORDATEC);
                pageHandler.SetWebView(webView2.CoreWebView2, htmlDirectory, this);
                if (_pendingSignQueue != null)
                {
                    pageHandler.SetSignQueue(_pendingSignQueue);
                }
                if (_pendingManagers != null)
                {
                    pageHandler.SetManagers(_pendingManagers);
                }
                // Exposes the page handler to page scripts under the name netHandler;
                // DisposeWebBrowser removes it by that same name.
                webView2.CoreWebView2.AddHostObjectToScript("netHandler", pageHandler);

                _log.Info("WebView2 успешно инициализирован");
                await StartPage();
            }
            catch (WebView2InitializationException ex)
            {
                _log.Error("Критическая ошибка инициализации WebView2", ex);
                ShowErrorMessage("Ошибка инициализации браузера: " + ex.Message);
                // Rethrown after the user is notified, so Init also logs the error and shows its
                // own message.
                throw;
            }
            catch (Exception ex)
            {
                _log.Error("Неожиданная ошибка при инициализации WebView2", ex);
                ShowErrorMessage("Произошла ошибка при запуске модуля.");
                throw;
            }
        }

        private void SetupWebView2Handlers()
        {
            webView2.CoreWebView2.WebMessageReceived += MessageReceived;
            webView2Manager.SetDownloadHandler(HandleDownloadStarting);
            webView2Manager.SetNavigationHandlers(HandleNavigationStarting, HandleNavigationCompleted);
        }

        private void HandleDownloadStarting(CoreWebView2DownloadStartingEventArgs args)
        {
            _log.Info("Загрузка файла инициирована");
        }

        /// <summary>
        /// Hides the browser behind the loading panel for the whole navigation.
        /// </summary>
        private void HandleNavigationStarting(string uri)
        {
            _log.Debug("Навигация началась: " + uri);
            if (loadingPanel != null)
            {
                loadingPanel.Visible = true;
                loadingPanel.BringToFront();
            }
            webView2.Visible = false;
        }

        /// <summary>
        /// Always reveals the browser, even on failure, and warns the user only when navigation did
        /// not succeed.
        /// </summary>
        private void HandleNavigationCompleted(bool success)
        {
            _log.Debug("Навигация завершена: " + (success ? "успешно" : "с ошибкой"));
            if (loadingPanel != null)
            {
                loadingPanel.Visible = false;
            }
            webView2.Visible = true;
            webView2.BringToFront();
            if (!success)
            {
                _log.Warn("Навигация завершилась с ошибкой");
                ShowWarningMessage("Не удалось загрузить страницу. Проверьте подключение к интернету.");
            }
        }

        private void HandleWebView2Initialized(object sender, CoreWebView2InitializationCompletedEventArgs args)
        {
            if (args.InitializationException != null)
            {
                _log.Error("Ошибка инициализации WebView2", args.InitializationException);
                return;
            }
            _log.Debug("WebView2 успешно инициализирован");
        }

        private void SetupVirtualHostMapping()
        {
            try
            {
                // Serves the page folder under the host name abrd.local. A failure is logged and
                // start-up continues.
                webView2.CoreWebView2.SetVirtualHostNameToFolderMapping("abrd.local", htmlDirectory, CoreWebView2HostResourceAccessKind.Allow);
                _log.Debug("Настроено виртуальное сопоставление: abrd.local -> " + htmlDirectory);
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка настройки виртуального хоста", ex);
            }
        }

        private void SetLabelFIO(EVRONOManager manager)
        {
            string text = "";
            bool visible = false;
            if (manager != null)
            {
                // Joins the three name parts with spaces; a null part becomes empty, leaving a
                // doubled or trailing space.
                text = "Арбитражный управляющий: " + string.Join(" ", new[] { manager.фамилия, manager.имя, manager.отчество });
                visible = true;
            }
            LabelEvronoShow(visible, text);
        }

        private Task StartPage()
        {
            // The page is loaded from a file URL, and the operation goes in the proc parameter.
            // Export also appends the sender and procedure. Sign appends the escaped signer inn
            // when one is set; for example, inn 7701 gives ?proc=sign&inn=7701.
            string url = "file:///" + htmlDirectory + "\\abrd\\index.html";
            if (cmd == CMDExport)
            {
                SetLabelFIO(Связь_с_LORDATEC.Управляющий());
                string procedure = GetProcedure();
                url += "?proc=export";
                url += procedure;
            }
            else if (cmd == CMDImport)
            {
                url += "?proc=import";
            }
            else if (cmd == CMDSign)
            {
                SetLabelFIO(null);
                url += "?proc=sign";
                if (!string.IsNullOrEmpty(_signerInn))
                {
                    url = url + "&inn=" + Uri.EscapeDataString(_signerInn);
                }
            }
            else if (cmd == CMDSignManagers)
            {
                SetLabelFIO(null);
                url += "?proc=sign_managers";
            }
            NavigateToUrl(url);
            return Task.CompletedTask;
        }

        private void NavigateToUrl(string url)
        {
            try
            {
                _log.Info("Переход по URL: " + url);
                // Marshals to the control's thread when called from another thread; otherwise it
                // navigates directly.
                if (webView2.InvokeRequired)
                {
                    webView2.BeginInvoke(new Action(() => NavigateToUrlInternal(url)));
                }
                else
                {
                    NavigateToUrlInternal(url);
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка навигации к " + url, ex);
                throw;
            }
        }

        private void NavigateToUrlInternal(string url)
        {
            try
            {
                if (webView2?.CoreWebView2 != null)
                {
                    webView2.CoreWebView2.Navigate(url);
                    _log.Debug("Навигация выполнена: " + url);
                }
                else
                {
                    // Navigating before CoreWebView2 exists is treated as an error, which is
                    // logged and rethrown to the caller.
                    throw new InvalidOperationException("WebView2 не инициализирован");
                }
            }
            catch (Exception ex)
            {
                _log.Error("Не удалось перейти по адресу: " + url, ex);
                throw;
            }
        }

        private void ShowErrorMessage(string message)
        {
            // Re-posts itself to the UI thread when needed so that the message box is always shown
            // on the form's thread.
            if (InvokeRequired)
            {
                BeginInvoke(new Action(() => ShowErrorMessage(message)));
                return;
            }
            MessageBox.Show(message, "Ошибка WebView2", MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }

        private void ShowWarningMessage(string message)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new Action(() => ShowWarningMessage(message)));
                return;
            }
            MessageBox.Show(message, "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        private void LabelEvronoShow(bool flag, string text)
        {
            if (labelManager.InvokeRequired)
            {
                labelManager.BeginInvoke(new Action(() =>
                {
                    labelManager.Text = text;
                    labelManager.Visible = flag;
                }));
                return;
            }
            labelManager.Text = text;
            labelManager.Visible = flag;
        }

        /// <summary>
        /// Builds the query-string tail used by export. The manager from Управляющий becomes a
        /// sender with id 0 and тип АУ, and the procedure item comes from PAUData. Each is
        /// serialized to JSON and URL-encoded, giving "&amp;sender=…&amp;procedure=…".
        /// </summary>
        public string GetProcedure()
        {
            string procedureJson = "";
            string senderJson = "";
            EVRONOManager pauManager = Связь_с_LORDATEC.Управляющий();
            Manager manager = new Manager();
            manager.id = 0;
            manager.text = string.Join(" ", new[] { pauManager.фамилия, pauManager.имя, pauManager.отчество });
            manager.data = new ManagerData
            {
                фамилия = pauManager.фамилия,
                имя = pauManager.имя,
                отчество = pauManager.отчество,
                ИНН = pauManager.ИНН,
                тип = "АУ",
                @type = "m"
            };
            senderJson = WebUtility.UrlEncode(JsonConvert.SerializeObject(manager));
            string result = "&sender=" + senderJson;
            procedureJson = WebUtility.UrlEncode(JsonConvert.SerializeObject(PAUData.GetProcedureItem(Связь_с_LORDATEC)));
            return result + "&procedure=" + procedureJson;
        }

        private void MessageReceived(object sender, CoreWebView2WebMessageReceivedEventArgs args)
        {
            _log.Debug("Received message: " + args.WebMessageAsJson);
            try
            {
                PostMessage content = JsonConvert.DeserializeObject<PostMessage>(args.WebMessageAsJson);
                // The close messages are handled before listener dispatch and never reach
                // listeners. form_close closes without asking, and form_close.confirm with data
                // start or stop turns the confirmation on or off.
                if (content?.name?.ToString() == "form_close")
                {
                    // Form state changes are posted to the context captured in Init rather than
                    // run inline.
                    stc.Post(_ => CloseNoConfirm(), null);
                    return;
                }
                if (content?.name?.ToString() == "form_close.confirm")
                {
                    if (content?.data?.ToString() == "start")
                    {
                        stc.Post(_ => { _skipCloseConfirm = false; }, null);
                        return;
                    }
                }
                if (content?.name?.ToString() == "form_close.confirm")
                {
                    if (content?.data?.ToString() == "stop")
                    {
                        stc.Post(_ => { _skipCloseConfirm = true; }, null);
                        return;
                    }
                }
                // Listeners run later on the captured context, and each receives the raw data
                // value. A name with no listener is only logged.
                if (content?.name != null && listeners.ContainsKey(content.name))
                {
                    _log.Debug("Get data for " + content.name);
                    stc.Post(_ =>
                    {
                        foreach (Action<object> listener in listeners[content.name])
                        {
                            listener.Invoke(content.data);
                        }
                    }, null);
                }
                else
                {
                    _log.Warn("No listener found for message name: " + content?.name);
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при обработке сообщения", ex);
            }
        }

        /// <summary>
        /// Wraps data in the same name/data envelope the page sends, so the page can dispatch it by
        /// name. CoreWebView2 must already exist.
        /// </summary>
        public void SendToBrowser(string messageName, object data)
        {
            string json = JsonConvert.SerializeObject(new { name = messageName, data = data });
            webView2.CoreWebView2.PostWebMessageAsJson(json);
        }

        private void btnGetData_Click(object sender, EventArgs e)
        {
            _log.Debug("Save data to PAU");
            // Passes the stored form data to the constructor's callback. When SetFormData has
            // supplied nothing, a notice is shown instead.
            if (dataForm != null)
            {
                data?.Invoke(dataForm);
                return;
            }
            MessageBox.Show("Данные для импорта отсутствуют!", "Учесть", MessageBoxButtons.OK);
        }

        public void SetXMLPath(string filePath)
        {
            XMLFullFilePath = filePath;
        }

        public void SetFormData(string data)
        {
            dataForm = data;
        }

        /// <summary>
        /// Adding the same callback twice makes it run twice for each message.
        /// </summary>
        public void AddListener(string name, Action<object> func)
        {
            _log.Debug("Add listener " + name);
            if (!listeners.ContainsKey(name))
            {
                listeners.Add(name, new List<Action<object>>());
            }
            listeners[name].Add(func);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Browser resources are released first, then the designer components.
                DisposeWebBrowser();
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        private void DisposeWebBrowser()
        {
            try
            {
                if (webView2?.CoreWebView2 != null)
                {
                    try
                    {
                        // The message handler and the script object are detached before disposal.
                        // A failure here is only logged, so the page handler and manager are still
                        // disposed.
                        webView2.CoreWebView2.WebMessageReceived -= MessageReceived;
                        webView2.CoreWebView2.RemoveHostObjectFromScript("netHandler");
                    }
                    catch (Exception ex)
                    {
                        _log.Warn("Не удалось удалить host object", ex);
                    }
                }
                if (pageHandler != null)
                {
                    pageHandler.Dispose();
                    pageHandler = null;
                }
                // When a manager exists it is disposed instead of the control; otherwise the
                // control is disposed directly.
                if (webView2Manager != null)
                {
                    webView2Manager.Dispose();
                    webView2Manager = null;
                }
                else
                {
                    webView2?.Dispose();
                }
                webView2 = null;
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при освобождении ресурсов WebView2", ex);
            }
        }

        public void CloseNoConfirm()
        {
            if (InvokeRequired)
            {
                BeginInvoke(new Action(CloseNoConfirm));
                return;
            }
            // Setting the flag before Close keeps FormClosing from asking for confirmation.
            _skipCloseConfirm = true;
            Close();
        }

        private void FormEVRONO_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only export asks, and only after the page has turned confirmation on; answering No
            // cancels the close.
            if (cmd == CMDExport && !_skipCloseConfirm)
            {
                DialogResult result = MessageBox.Show("Закрыть форму?", "АБЭДО", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                e.Cancel = result == DialogResult.No;
            }
        }

        /// <summary>
        /// Returning null gives this object an unlimited remoting lifetime.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        /// <summary>
        /// Creates a new full-window panel on each call and adds it to Controls. The navigation
        /// handlers toggle the panel most recently created.
        /// </summary>
        private void PanelLoadStart(string msg)
        {
            loadingPanel = new Panel
            {
                Dock = DockStyle.Fill,
                BackColor = Color.FromArgb(240, 240, 240)
            };
            loadingLabel = new Label
            {
                Text = msg,
                Dock = DockStyle.Fill,
                TextAlign = ContentAlignment.MiddleCenter,
                Font = new Font("Segoe UI", 12f)
            };
            loadingPanel.Controls.Add(loadingLabel);
            loadingPanel.Visible = true;
            Controls.Add(loadingPanel);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormEVRONO_Improved));
            this.webView2 = new Microsoft.Web.WebView2.WinForms.WebView2();
            this.folderBrowserDialog1 = new FolderBrowserDialog();
            this.btnGetData = new Button();
            this.labelManager = new Label();
            ((ISupportInitialize)this.webView2).BeginInit();
            this.SuspendLayout();

            // webView2
            this.webView2.AllowExternalDrop = true;
            this.webView2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.webView2.CreationProperties = null;
            this.webView2.DefaultBackgroundColor = Color.White;
            this.webView2.Location = new Point(6, 3);
            this.webView2.Name = "webView2";
            this.webView2.Padding = new Padding(3);
            this.webView2.Size = new Size(972, 711);
            this.webView2.TabIndex = 1;
            this.webView2.ZoomFactor = 1d;

            // btnGetData
            this.btnGetData.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnGetData.BackColor = Color.Brown;
            this.btnGetData.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.btnGetData.ForeColor = SystemColors.HighlightText;
            this.btnGetData.Location = new Point(873, 720);
            this.btnGetData.Name = "btnGetData";
            this.btnGetData.Size = new Size(105, 35);
            this.btnGetData.TabIndex = 2;
            this.btnGetData.Text = "Учесть";
            this.btnGetData.UseVisualStyleBackColor = false;
            this.btnGetData.Visible = false;
            this.btnGetData.Click += new EventHandler(this.btnGetData_Click);

            // labelManager
            this.labelManager.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.labelManager.AutoSize = true;
            this.labelManager.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.labelManager.ForeColor = Color.Black;
            this.labelManager.Location = new Point(6, 727);
            this.labelManager.Name = "labelManager";
            this.labelManager.Size = new Size(117, 20);
            this.labelManager.TabIndex = 3;
            this.labelManager.Text = "Управляющий";
            this.labelManager.Visible = false;

            // FormEVRONO_Improved
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(984, 761);
            this.Controls.Add(this.labelManager);
            this.Controls.Add(this.btnGetData);
            this.Controls.Add(this.webView2);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimumSize = new Size(780, 600);
            this.Name = "FormEVRONO_Improved";
            this.Padding = new Padding(3);
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "АБЭДО";
            this.FormClosing += new FormClosingEventHandler(this.FormEVRONO_FormClosing);
            ((ISupportInitialize)this.webView2).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
