using log4net;
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Контейнер компонента WebView2 браузера
    /// </summary>
    public class UCWebView2Container : UserControl
    {
        private static ILog _log = LogManager.GetLogger(typeof(UCWebView2Container));

        public const string USER_CACHE_FOLDER = @"EvvoTo\AMA\WebView2_Cache\";

        private const string DEF_HOST_OBJECT_NAME = "external";
        /// <summary>
        /// An HRESULT that InitializeAsync treats as an aborted initialization, for example when
        /// the window is closed while the browser is still being created; only this code is logged
        /// at Debug level and swallowed.
        /// </summary>
        private const int HRESULT_ABORT_CODE = -2147467260;

        private readonly string _appdata = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        private readonly string _userDataDir;

        private string _runtimeVer = string.Empty;

        private bool _isWebBrowserContextMenuAvailable;
        private string _userAgent = string.Empty;
        private object _objectForScripting;
        private string _objectForScriptingName = DEF_HOST_OBJECT_NAME;
        private bool _browserWarningLogMessagesEnabled;
        private string _navigateToUrlWhenInit;
        private bool _browserConsoleLogMessagesEnabled;
        /// <summary>
        /// Script error forwarding is on by default, unlike console and warning messages.
        /// </summary>
        private bool _browserRuntimeErrorMessagesEnabled = true;
        private Control _ctlRuntimeNotAvailable;
        private bool _isBuiltInErrorPageEnabled;
        private uint _browserProcessID;
        private bool _browserCacheDeleted;

        private readonly WebView2RecreationHelper _recreationHelper = new WebView2RecreationHelper();
        private Dictionary<string, FrameWorker> _framesByNames = new Dictionary<string, FrameWorker>();
        private readonly List<string> _webResourceFilters = new List<string>();

        private IContainer components;
        private Microsoft.Web.WebView2.WinForms.WebView2 webViewBrowser;

        #region Properties

        /// <summary>
        /// Возвращает версию WebView2 Runtime. Если версия не установлена, то возвращает пустую строку.
        /// </summary>
        public string WebView2RuntimeVersion => _runtimeVer;

        /// <summary>
        /// Версия WebView2 Runtime установлена.
        /// </summary>
        public bool IsRuntimeAvailable => !string.IsNullOrEmpty(WebView2RuntimeVersion);

        /// <summary>
        /// Инициализацировано свойство CoreWebView2.
        /// </summary>
        public bool CoreWebView2Available
            => IsRuntimeAvailable &&
            webViewBrowser != null &&
            !webViewBrowser.IsDisposed &&
            webViewBrowser.IsHandleCreated &&
            (bool)webViewBrowser.Invoke((Func<bool>)delegate () { return webViewBrowser.CoreWebView2 != null; });

        /// <summary>
        /// Устанавливает или возвращает доступность контекстного меню браузера в случае, если компонент WebView2 ещё не инициализирован, 
        /// если компонент WebView2 инициализирован, то функция возвращает настройку AreDefaultContextMenusEnabled браузера.
        /// </summary>
        public bool IsWebBrowserContextMenuAvailable
        {
            get
            {
                // After initialization the browser setting is the source of truth; before it, the
                // stored value is returned and applied later by InitBrowserSettings.
                if (CoreWebView2Available)
                    return webViewBrowser.CoreWebView2.Settings.AreDefaultContextMenusEnabled;
                return _isWebBrowserContextMenuAvailable;
            }
            set
            {
                // The value is always stored so that it survives a browser restart, where
                // InitBrowserSettings reapplies it to the new browser.
                _isWebBrowserContextMenuAvailable = value;
                if (CoreWebView2Available)
                    webViewBrowser.CoreWebView2.Settings.AreDefaultContextMenusEnabled = value;
            }
        }

        /// <summary>
        /// Возвращает или устанавливает UA строку браузера, при инициализации компонента WebView2. Если компонент инициализирован, то возвращает UserAgent браузера.
        /// </summary>
        public string UserAgent
        {
            get
            {
                if (CoreWebView2Available)
                    return webViewBrowser.CoreWebView2.Settings.UserAgent;
                return _userAgent;
            }
            set
            {
                // An empty string is stored but never applied by InitBrowserSettings, so the
                // browser's default user agent stays in effect until a non-empty value is set.
                _userAgent = value;
                if (CoreWebView2Available)
                    webViewBrowser.CoreWebView2.Settings.UserAgent = value;
            }
        }

        /// <summary>
        /// Возвращает или устанавливает имя объекта ObjectForScripting.
        /// </summary>
        public string ObjectForScriptingName
        {
            get { return _objectForScriptingName; }
            // Changing the name after an object has been added does not rename it in the browser;
            // the old name is used for removal only if the name is unchanged, so set this before
            // ObjectForScriptng.
            set { _objectForScriptingName = value; }
        }

        /// <summary>
        /// Устанавливает или возвращает объект, доступный из JS через свойство window.chrome.webview.hostObjects.[имя объекта].
        /// Чтение из JS: var m = window.chrome.webview.hostObjects.[имя объекта].[член класса].[метод1]();
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object ObjectForScriptng
        {
            get { return _objectForScripting; }
            set
            {
                if (DesignMode)
                    return;
                // The previous object is removed under the current name before the new value is
                // validated, so a rejected value still leaves scripts without the old object while
                // the field keeps pointing at it.
                if (_objectForScripting != null && CoreWebView2Available)
                    webViewBrowser.CoreWebView2.RemoveHostObjectFromScript(_objectForScriptingName);
                // The type must carry ComVisibleAttribute directly; the check passes a false
                // inherit flag, so an attribute declared only on a base class is not found. Null
                // is accepted and simply clears the object.
                if (value != null && value.GetType().GetCustomAttributes(typeof(ComVisibleAttribute), false).Length == 0)
                    throw new ArgumentException("ObjectForScriptng должен содержать атрибут [ComVisible(true)].");

                _objectForScripting = value;
                if (_objectForScripting != null && CoreWebView2Available)
                    webViewBrowser.CoreWebView2.AddHostObjectToScript(_objectForScriptingName, _objectForScripting);
            }
        }

        /// <summary>
        /// Абсолютная ссылка страницы
        /// </summary>
        public string Url
        {
            get
            {
                if (CoreWebView2Available)
                    return webViewBrowser.Source.ToString();
                return string.Empty;
            }
        }

        /// <summary>
        /// Установить контрол, который будет отображаться в случае, если отсутствует среда выполнения WebView2 Runtime
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Control RuntimeErrorUserControl
        {
            get { return _ctlRuntimeNotAvailable; }
            set
            {
                if (DesignMode)
                    return;

                // The replacement is applied only while the runtime is missing; once a runtime
                // version was found the value is ignored and the getter keeps returning the old
                // control.
                if (!IsRuntimeAvailable)
                {
                    if (_ctlRuntimeNotAvailable != null)
                    {
                        Controls.Remove(_ctlRuntimeNotAvailable);
                        _ctlRuntimeNotAvailable.Dispose();
                    }

                    _ctlRuntimeNotAvailable = value;
                    // A null value throws here, after the previous control has already been
                    // removed and disposed.
                    _ctlRuntimeNotAvailable.Location = new System.Drawing.Point(0, 0);
                    _ctlRuntimeNotAvailable.Dock = DockStyle.Fill;
                    Controls.Add(_ctlRuntimeNotAvailable);
                }
            }
        }

        /// <summary>
        /// Включает или возвращает наличие сообщений js-консоли - console.log. Включить можно только до инициализации компонента WebView2.
        /// Для подписки используйте одноимённое событие
        /// </summary>
        public bool IsAvailableConsoleMessages
        {
            get { return _browserConsoleLogMessagesEnabled; }
            set
            {
                // Changes are accepted only before the browser is initialized, because
                // InitBrowserLogEvents reads these flags once and subscribes to the matching
                // DevTools events at that point.
                if (!CoreWebView2Available)
                    _browserConsoleLogMessagesEnabled = value;
            }
        }

        /// <summary>
        /// Включает или возвращает наличие сообщений браузера WARNING в log-файле. Включить можно только до инициализации компонента WebView2.
        /// Для подписки используйте одноимённое событие
        /// </summary>
        public bool IsAvailableBrowserWarnMessages
        {
            get { return _browserWarningLogMessagesEnabled; }
            set
            {
                if (!CoreWebView2Available)
                    _browserWarningLogMessagesEnabled = value;
            }
        }

        /// <summary>
        /// Включает или возвращает наличие сообщений браузера об ошибке JS в консоли. Для получения сообщений об ошибках 
        /// необходимо добавить подписку на событие WebBrowserWrapper.RuntimeExceptionMessageSent"
        /// </summary>
        public bool IsAvailableRuntimeErrorMessages
        {
            get { return _browserRuntimeErrorMessagesEnabled; }
            set
            {
                if (!CoreWebView2Available)
                    _browserRuntimeErrorMessagesEnabled = value;
            }
        }

        /// <summary>
        /// Фреймы браузера
        /// </summary>
        public IEnumerable<FrameWorker> Frames => _framesByNames.Values;

        /// <summary>
        /// Активация встроенной страницы WebView2 для отображения сведений об ошибках сетевого подключения и HTTP-ответа.
        /// </summary>
        public bool IsBuiltInErrorPageEnabled
        {
            get
            {
                return _isBuiltInErrorPageEnabled;
            }
            set
            {
                _isBuiltInErrorPageEnabled = value;
                if (CoreWebView2Available)
                    webViewBrowser.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = value;
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Произошло событие консоли браузера
        /// </summary>
        public event EventHandler<ConsoleMessageEventArgs> ConsoleMessageSent;

        /// <summary>
        /// Произошло событие браузера с приоритетом WARNING
        /// </summary>
        public event EventHandler<WarningMessageEventArgs> WarningLogMessageSent;

        /// <summary>
        /// Произошло исключение выполнения JavaScript
        /// </summary>
        public event EventHandler<RuntimeExceptionEventArgs> RuntimeExceptionMessageSent;

        /// <summary>
        /// Событие начала навигации в браузере
        /// </summary>
        public event EventHandler<NavigationStartingEventArgs> NavigationStarting;

        /// <summary>
        /// Произошло событие завершения навигации в браузере
        /// </summary>
        public event EventHandler<NavigationCompletedEventArgs> NavigationCompleted;

        /// <summary>
        /// The address of the page changed (CoreWebView2.SourceChanged).
        /// </summary>
        public event Action SourceChanged;

        /// <summary>
        /// The browser is not initialized (or no longer is): no CoreWebView2 to run scripts in.
        /// </summary>
        public bool CoreWebView2IsNull => !CoreWebView2Available;

        private void CoreWebView2_SourceChanged(object sender, CoreWebView2SourceChangedEventArgs e)
        {
            SourceChanged?.Invoke();
        }

        /// <summary>
        /// Произошло событие запроса новой вкладки в браузере
        /// </summary>
        public event EventHandler<NewWindowRequestedEventArgs> NewWindowRequested;

        /// <summary>
        /// Новый процесс браузера создан
        /// </summary>
        public event Action WebBrowserProcessRestarted;

        /// <summary>
        /// Создан новый фрейм браузера
        /// </summary>
        public event Action<FrameWorker> FrameCreated;

        /// <summary>
        /// Перехвачен запрос, адрес которого подходит под фильтр AddWebResourceRequestedFilter
        /// </summary>
        public event EventHandler<WebResourceRequestedEventArgs> WebResourceRequested;
        #endregion

        /// <summary>
        /// Requests of any kind whose URI matches the pattern are raised as WebResourceRequested.
        /// The pattern is kept, so a browser created later (or after a crash) gets it too.
        /// </summary>
        public void AddWebResourceRequestedFilter(string uriPattern)
        {
            _webResourceFilters.Add(uriPattern);
            if (CoreWebView2Available)
                webViewBrowser.CoreWebView2.AddWebResourceRequestedFilter(uriPattern, CoreWebView2WebResourceContext.All);
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public UCWebView2Container()
        {
            // When hosted by the designer process, no user data folder is made, the runtime
            // version stays empty and browser initialization is skipped, so the control can be
            // drawn in the forms designer without starting a browser.
            var isDevMode = Process.GetCurrentProcess().ProcessName == "devenv";
            if (!isDevMode)
            {
                // The current tick count gives each control instance its own user data folder
                // under the roaming application data path, so two instances never share a browser
                // cache and each can delete its own folder on close.
                var sUserDataSub = DateTime.Now.Ticks.ToString();
                _userDataDir = Path.Combine(_appdata, USER_CACHE_FOLDER, sUserDataSub);

                try
                {
                    _runtimeVer = CoreWebView2Environment.GetAvailableBrowserVersionString();
                }
                catch (WebView2RuntimeNotFoundException ex)
                {
                    _log.Error("Среда выполнения MS Edge WebView2 Runtime не установлена на компьютере.", ex);
                }
                catch (DllNotFoundException ex)
                {
                    _log.Error("Не найдена библиотека WebView2Loader.dll.", ex);
                }
            }

            InitializeComponent();

            if (isDevMode)
            {
                return;
            }

            // The browser control's parameters are captured here, before initialization, so that
            // after a browser process crash a new control can be built with the same settings.
            _recreationHelper.CopyWebBrowserParameters(webViewBrowser);

            // InitializeAsync is async void and is not awaited; the constructor returns while the
            // browser environment is still being created, so CoreWebView2Available may be false
            // for a while after construction.
            InitializeAsync();

            //Даем инициализироваться компоненту WebView
            Thread.Sleep(300);
        }

        #region Public methods

        /// <summary>
        /// Метод, выполняющий навигацию браузера по ссылке. В случае, если компонет WebView2 не инициализирован, ссылка в параметре url будет обработана при инициализации.
        /// </summary>
        /// <param name="url">Ссылка</param>
        public void Navigate(string url)
        {
            // Before initialization only the last requested URL is kept; earlier calls are
            // overwritten and InitBrowserSettings navigates to it once the browser is ready.
            if (CoreWebView2Available)
                webViewBrowser.CoreWebView2.Navigate(url);
            else
                _navigateToUrlWhenInit = url;
        }

        /// <summary>
        /// Runs a script in the page as it is (CoreWebView2.ExecuteScriptAsync): the result as JSON.
        /// </summary>
        public Task<string> ExecuteScriptAsync(string script)
        {
            return webViewBrowser.CoreWebView2.ExecuteScriptAsync(script);
        }

        /// <summary>
        /// Calls a DevTools protocol method with its parameters as JSON; the result as JSON.
        /// </summary>
        public Task<string> CallDevToolsProtocolMethodAsync(string methodName, string parametersAsJson)
        {
            return webViewBrowser.CoreWebView2.CallDevToolsProtocolMethodAsync(methodName, parametersAsJson);
        }

        /// <summary>
        /// Выполняет кусок javascript-кода.
        /// </summary>
        /// <param name="code">Код без окна DOM для выполнения</param>
        /// <returns></returns>
        public async Task<string> InvokeScript(string code)
        {
            return await WebView2Invoker.InvokeScript(webViewBrowser, code);
        }

        /// <summary>
        /// Выполняет пользовательскую функцию JavaScript.
        /// 
        /// Функция вызывается напрямую, без обращения к окну DOM. Если функция не определена, то возвращается ошибка TargetInvocationException.
        /// При выполнении функции, все параметры из массива args приводятся к корректному формату структуры js-файла.
        /// </summary>
        /// <param name="functionName">Имя функции</param>
        /// <param name="args">Параметры</param>
        /// <returns></returns>
        public async Task<string> InvokeScript(string functionName, params object[] args)
        {
            return await WebView2Invoker.InvokeScript(webViewBrowser, functionName, args);
        }

        /// <summary>
        /// Выполняет пользовательскую функцию JavaScript.
        /// Функция вызывается напрямую, без обращения к окну DOM. Если функция не определена, то возвращается ошибка TargetInvocationException.
        /// При выполнении функции, все параметры из массива args приводятся к корректному формату структуры js-файла.
        /// </summary>
        /// <param name="jsCodeBefore">Данный код будет выполнен перед выполнением функции.</param>
        /// <param name="functionName">Имя функции</param>
        /// <param name="args">Параметры</param>
        /// <returns></returns>
        public async Task<string> InvokeScript(string jsCodeBefore, string functionName, params object[] args)
        {
            return await WebView2Invoker.InvokeScript(webViewBrowser, jsCodeBefore, functionName, args);
        }

        /// <summary>
        /// Выполняет пользовательскую функцию JavaScript; аргументы передаются через WebView2Invoker.InvokeScriptClear.
        /// </summary>
        public async Task<string> InvokeScriptClear(string functionName, params object[] args)
        {
            return await WebView2Invoker.InvokeScriptClear(webViewBrowser, functionName, args);
        }

        /// <summary>
        /// Выполняется пользовательская функция JavaScript для корректной обработки события завершения COMmand объекта
        /// </summary>
        /// <param name="resultObj">Данные, отправленные в функцию в формате js-объекта.</param>
        public async void InvokeExternalObjectSuccess(object id, object resultObj)
        {
            // The guid and result object are turned into a JavaScript argument list, so the page
            // receives the call as success(id, result) on window.externalObj.
            string str = JavascriptCodeHelper.GetArgsString(new object[] { id, resultObj });
            string jsCode = "window.externalObj.success(" + str + ");";
            await WebView2Invoker.InvokeScript(webViewBrowser, jsCode);
        }

        /// <summary>
        /// Выполняется пользовательская функция JavaScript для корректной обработки события ошибки COMmand объекта
        /// </summary>
        /// <param name="resultObj">Данные, отправленные в функцию в формате js-объекта.</param>
        public async void InvokeExternalObjectFail(object id, object resultObj)
        {
            string str = JavascriptCodeHelper.GetArgsString(new object[] { id, resultObj });
            string jsCode = "window.externalObj.fail(" + str + ");";
            await WebView2Invoker.InvokeScript(webViewBrowser, jsCode);
        }

        /// <summary>
        /// Асинхронно печатает текущую веб-страницу в PDF указанного формата.
        /// </summary>
        /// <param name="outputPath">куда будет отправлен PDF файл</param>
        /// <param name="settings">настройки печати HTML-страницы</param>
        /// <returns>результат операции печати PDF файла</returns>
        public async Task<bool> PrintToPdfAsync(string outputPath, CoreWebView2PrintSettings settings = null)
        {
            // Default settings print backgrounds and omit header and footer. CoreWebView2 is used
            // directly, so this method needs an initialized browser.
            if (settings == null)
            {
                settings = webViewBrowser.CoreWebView2.Environment.CreatePrintSettings(); 
                settings.ShouldPrintBackgrounds = true;
                settings.ShouldPrintHeaderAndFooter = false; //печатаем без нижнего колонтитула
            }
            //печатаем в PDF файл
            return await webViewBrowser.CoreWebView2.PrintToPdfAsync(outputPath, settings);
        }

        #endregion

        #region Default for WebView2

        /// <summary>
        /// Добавление элемента контроля в случае, если не установлен WebView2 Runtime
        /// </summary>
        private void AddDefaultRuntimeErrorControl()
        {
            _ctlRuntimeNotAvailable = new UCWebView2RuntimeNotFound();
            _ctlRuntimeNotAvailable.Name = "_ctlRuntimeNotAvailable";
            _ctlRuntimeNotAvailable.Width = Width;
            _ctlRuntimeNotAvailable.Height = Height;
            _ctlRuntimeNotAvailable.Dock = DockStyle.Fill;
            Controls.Add(_ctlRuntimeNotAvailable);
        }

        /// <summary>
        /// Асинхронный метод создания браузера WebView2
        /// </summary>
        /// <returns></returns>
        private async void InitializeAsync()
        {
            if (IsRuntimeAvailable)
            {
                try
                {
                    // The environment is started with SmartScreen protection disabled through a
                    // command-line feature flag; the crash recovery path in
                    // CoreWebView2_ProcessFailed creates its environment with the same options.
                    var options = new CoreWebView2EnvironmentOptions("--disable-features=msSmartScreenProtection");

                    // The environment is bound to this instance's user data folder, which Dispose
                    // later deletes once the browser process has exited.
                    var environment = await CoreWebView2Environment.CreateAsync(userDataFolder: _userDataDir, options: options);
                    await webViewBrowser.EnsureCoreWebView2Async(environment);

                    _log.InfoFormat("WebView2 Runtime Version: {0}", webViewBrowser.CoreWebView2.Environment.BrowserVersionString);

                    // Settings are applied before any event subscription so that the pending
                    // navigation started inside InitBrowserSettings already runs with the
                    // configured settings.
                    InitBrowserSettings();

                    webViewBrowser.CoreWebView2.ProcessFailed += CoreWebView2_ProcessFailed;

                    webViewBrowser.CoreWebView2.NavigationStarting += CoreWebView2_NavigationStarting;
                    webViewBrowser.CoreWebView2.NavigationCompleted += CoreWebView2_NavigationCompleted;
                    webViewBrowser.CoreWebView2.NewWindowRequested += CoreWebView2_NewWindowRequested;
                    webViewBrowser.CoreWebView2.SourceChanged += CoreWebView2_SourceChanged;

                    // Only document requests are intercepted, so resources loaded by a page such
                    // as scripts and images do not reach CoreWebView2_WebResourceRequested.
                    webViewBrowser.CoreWebView2.AddWebResourceRequestedFilter("*", CoreWebView2WebResourceContext.Document);
                    webViewBrowser.CoreWebView2.WebResourceRequested += CoreWebView2_WebResourceRequested;

                    await InitBrowserLogEvents();
                }
                catch (COMException ex)
                {
                    // An aborted initialization is expected when the window closes during
                    // creation; any other COM error is rethrown and, since this method is async
                    // void, surfaces on the UI thread's synchronization context.
                    if (ex.HResult == HRESULT_ABORT_CODE)
                    {
                        //WebView2 creation failed with exception = {"Инициализация WebView2 была прервана."}
                        //или просто ошибка при закрытии окна при удалении браузера
                        _log.Debug("Ошибка при инициализации процесса WebView2 из-за прерывания (закрытия окна)");
                        _log.DebugFormat("Ошибка: {0}", ex.Message);
                        return;
                    }

                    throw ex;
                }
            }
            else
            {
                // Without a runtime the browser control is taken out and a default notice control
                // is added, unless RuntimeErrorUserControl already supplied one.
                Controls.Remove(webViewBrowser);
                if (_ctlRuntimeNotAvailable == null)
                    AddDefaultRuntimeErrorControl();
            }
        }

        /// <summary>
        /// Runs for a browser control recreated after a crash; it repeats the setup done by
        /// InitializeAsync so that the new browser gets the same settings, handlers and log
        /// subscriptions.
        /// </summary>
        private async void webViewBrowser_CoreWebView2InitializationCompleted(object sender, CoreWebView2InitializationCompletedEventArgs e)
        {
            if (!e.IsSuccess)
                return;
            _log.InfoFormat("WebView2 Runtime Version: {0}", webViewBrowser.CoreWebView2.Environment.BrowserVersionString);

            InitBrowserSettings();

            webViewBrowser.CoreWebView2.ProcessFailed += CoreWebView2_ProcessFailed;

            webViewBrowser.CoreWebView2.NavigationStarting += CoreWebView2_NavigationStarting;
            webViewBrowser.CoreWebView2.NavigationCompleted += CoreWebView2_NavigationCompleted;
            webViewBrowser.CoreWebView2.NewWindowRequested += CoreWebView2_NewWindowRequested;
            webViewBrowser.CoreWebView2.SourceChanged += CoreWebView2_SourceChanged;

            webViewBrowser.CoreWebView2.AddWebResourceRequestedFilter("*", CoreWebView2WebResourceContext.Document);
            webViewBrowser.CoreWebView2.WebResourceRequested += CoreWebView2_WebResourceRequested;

            await InitBrowserLogEvents();
        }

        /// <summary>
        /// Инициализация параметров браузера WebView2
        /// </summary>
        private void InitBrowserSettings()
        {
            webViewBrowser.CoreWebView2.Settings.AreDevToolsEnabled = false;
            webViewBrowser.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = false;
            webViewBrowser.CoreWebView2.Settings.IsPasswordAutosaveEnabled = false;
            webViewBrowser.CoreWebView2.Settings.IsGeneralAutofillEnabled = false;
            webViewBrowser.CoreWebView2.Settings.IsSwipeNavigationEnabled = false;
            webViewBrowser.CoreWebView2.IsMuted = true;
            // Stored property values are reapplied here, which carries them over to a browser
            // recreated after a process failure.
            webViewBrowser.CoreWebView2.Settings.AreDefaultContextMenusEnabled = _isWebBrowserContextMenuAvailable;
            webViewBrowser.CoreWebView2.Settings.IsWebMessageEnabled = false;
            webViewBrowser.CoreWebView2.Settings.IsStatusBarEnabled = false;
            webViewBrowser.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = _isBuiltInErrorPageEnabled;
            
            if (!string.IsNullOrEmpty(_userAgent))
                webViewBrowser.CoreWebView2.Settings.UserAgent = _userAgent;

            // The host object is exposed under the current name; CoreWebView2_ProcessFailed
            // restores the field after DisposeWebBrowser clears it so that this line runs again
            // for the new browser.
            if (_objectForScripting != null)
                webViewBrowser.CoreWebView2.AddHostObjectToScript(_objectForScriptingName, _objectForScripting);

            webViewBrowser.CoreWebView2.FrameCreated += CoreWebView2_FrameCreated;

            foreach (var uriPattern in _webResourceFilters)
                webViewBrowser.CoreWebView2.AddWebResourceRequestedFilter(uriPattern, CoreWebView2WebResourceContext.All);

            // The process id is kept so that Dispose can wait for this browser process to exit
            // before deleting the user data folder.
            _browserProcessID = webViewBrowser.CoreWebView2.BrowserProcessId;

            // The pending URL is not cleared, so every reinitialization, including one after a
            // crash, navigates to it again.
            if (!string.IsNullOrEmpty(_navigateToUrlWhenInit))
                webViewBrowser.CoreWebView2.Navigate(_navigateToUrlWhenInit);
        }

        private async Task InitBrowserLogEvents()
        {
            if (_browserWarningLogMessagesEnabled)
            {
                // Each DevTools domain must be enabled after subscribing, otherwise its events are
                // never sent to the handler.
                webViewBrowser.CoreWebView2.GetDevToolsProtocolEventReceiver("Log.entryAdded").DevToolsProtocolEventReceived += webViewBrowser_LogEntryAdded;
                await webViewBrowser.CoreWebView2.CallDevToolsProtocolMethodAsync("Log.enable", "{}");
            }

            if (_browserConsoleLogMessagesEnabled)
            {
                webViewBrowser.CoreWebView2.GetDevToolsProtocolEventReceiver("Console.messageAdded").DevToolsProtocolEventReceived += webViewBrowser_ConsoleMessage;
                await webViewBrowser.CoreWebView2.CallDevToolsProtocolMethodAsync("Console.enable", "{}");
            }

            if (_browserRuntimeErrorMessagesEnabled)
            {
                webViewBrowser.CoreWebView2.GetDevToolsProtocolEventReceiver("Runtime.exceptionThrown").DevToolsProtocolEventReceived += webViewBrowser_RuntimeExceptionThrown;
                await webViewBrowser.CoreWebView2.CallDevToolsProtocolMethodAsync("Runtime.enable", "{}");
            }
        }

        /// <summary>
        /// Фильтрация внешних запросов ресурсов по URL
        /// </summary>
        private void CoreWebView2_WebResourceRequested(object sender, CoreWebView2WebResourceRequestedEventArgs e)
        {
            // A substring match on the whole URI, so the host name also matches when it appears in
            // a path or query string; matching requests get an empty 404 response.
            if (e.Request.Uri.Contains("doubleclick.net"))
                e.Response = webViewBrowser.CoreWebView2.Environment.CreateWebResourceResponse(null, 404, "Not found", null);
            else if (WebResourceRequested != null)
            {
                string postData = null;
                if (e.Request.Content != null)
                    using (var reader = new StreamReader(e.Request.Content))
                        postData = reader.ReadToEnd();
                WebResourceRequested(this, new WebResourceRequestedEventArgs(e.Request.Uri, e.Request.Method, postData,
                    response => e.Response = CreateWebResourceResponse(response), () => e.GetDeferral()));
            }
        }

        /// <summary>
        /// The wrapper's response as the browser's one: bytes (or the UTF-8 text), status, content type and headers.
        /// </summary>
        private CoreWebView2WebResourceResponse CreateWebResourceResponse(WebResourceResponse response)
        {
            var headers = "Content-Type: " + response.ContentType;
            if (!string.IsNullOrEmpty(response.ContentDisposition))
                headers += "\r\nContent-Disposition: " + response.ContentDisposition;
            foreach (var header in response.Headers)
                headers += "\r\n" + header.Key + ": " + header.Value;
            var content = new MemoryStream(response.ContentBytes ?? System.Text.Encoding.UTF8.GetBytes(response.Content ?? string.Empty));
            return webViewBrowser.CoreWebView2.Environment.CreateWebResourceResponse(content, response.StatusCode, response.StatusText, headers);
        }

        /// <summary>
        /// Событие начала навигации в браузере (оболочка события WebView2)
        /// </summary>
        private void CoreWebView2_NavigationStarting(object sender, CoreWebView2NavigationStartingEventArgs e)
        {
            if (NavigationStarting != null)
            {
                var args = new NavigationStartingEventArgs(e.IsUserInitiated, e.NavigationId, e.Uri);
                // The wrapper event is given the browser's current cancel state, and whatever a
                // subscriber sets is copied back, so subscribers can cancel the navigation.
                args.Cancel = e.Cancel;
                NavigationStarting(this, args);
                e.Cancel = args.Cancel;
            }
        }

        /// <summary>
        /// Событие запроса новой вкладки в браузере (оболочка события WebView2)
        /// </summary>
        private void CoreWebView2_NewWindowRequested(object sender, CoreWebView2NewWindowRequestedEventArgs e)
        {
            if (NewWindowRequested != null)
            {
                var args = new NewWindowRequestedEventArgs(e.Uri);
                // Handled is copied back so that a subscriber can stop the browser from opening
                // its own new window.
                args.Handled = e.Handled;
                NewWindowRequested(this, args);
                e.Handled = args.Handled;
            }
        }

        /// <summary>
        /// Событие завершения навигации в браузере (оболочка события WebView2)
        /// </summary>
        private void CoreWebView2_NavigationCompleted(object sender, CoreWebView2NavigationCompletedEventArgs e)
        {
            if (NavigationCompleted != null)
            {
                var evArgs = new NavigationCompletedEventArgs();
                evArgs.IsSuccess = e.IsSuccess;
                evArgs.HttpStatusCode = e.HttpStatusCode;
                evArgs.NavigationId = e.NavigationId;
                evArgs.SetWebErrorStatusByWebView2(e.WebErrorStatus);

                // Raised through BeginInvoke, so subscribers run later on the UI thread rather
                // than inside the browser callback.
                Action eventMethod = () => NavigationCompleted(this, evArgs);
                RaiseEventSafeAsync(eventMethod);
            }
        }

        /// <summary>
        /// Событие создания фрейма в браузере (оболочка события WebView2)
        /// </summary>
        private void CoreWebView2_FrameCreated(object sender, CoreWebView2FrameCreatedEventArgs e)
        {
            var frameWorker = new FrameWorker(e.Frame, this.ParentForm);
            // Frames are keyed by name; a new frame with an existing name, including an empty one,
            // replaces the earlier entry, and the earlier FrameWorker is not disposed here.
            if (!_framesByNames.ContainsKey(e.Frame.Name))
                _framesByNames.Add(e.Frame.Name, frameWorker);
            else
                _framesByNames[e.Frame.Name] = frameWorker;

            FrameCreated?.Invoke(frameWorker);
        }

        /// <summary>
        /// Событие Console.messageAdded в браузере (оболочка события WebView2)
        /// </summary>
        private void webViewBrowser_ConsoleMessage(object sender, CoreWebView2DevToolsProtocolEventReceivedEventArgs e)
        {
            if (e != null && !string.IsNullOrEmpty(e.ParameterObjectAsJson))
            {
                //https://chromedevtools.github.io/devtools-protocol/tot/Console/#event-messageAdded
                DevToolsModels.DevToolsConsoleMessage msg = null;
                try
                {
                    // A malformed payload is ignored: the exception is swallowed and the null
                    // check below drops the message.
                    msg = Newtonsoft.Json.JsonConvert.DeserializeObject<DevToolsModels.DevToolsConsoleMessageContainer>(e.ParameterObjectAsJson).message;
                }
                catch { }
                if (msg == null)
                    return;

                // Without a subscriber the message goes only to the Debug log.
                if (ConsoleMessageSent != null)
                {
                    var args = new ConsoleMessageEventArgs(
                        msg.text, 
                        msg.LevelValue, 
                        msg.line, 
                        msg.column, 
                        msg.url);

                    Action eventMethod = () => ConsoleMessageSent(this, args);
                    RaiseEventSafeAsync(eventMethod);
                }
                else
                    _log.Debug($"WebView2 Сообщение в консоль - Текст: \"{msg.text}\", Ссылка: \"{msg.url}\", Тип: \"{msg.level}\"");
            }
        }

        /// <summary>
        /// Событие Log.entryAdded в браузере (оболочка события WebView2)
        /// </summary>
        private void webViewBrowser_LogEntryAdded(object sender, CoreWebView2DevToolsProtocolEventReceivedEventArgs e)
        {
            if (e != null && !string.IsNullOrEmpty(e.ParameterObjectAsJson))
            {
                DevToolsModels.DevToolsWarningLogMessage msg = null;
                try
                {
                    msg = Newtonsoft.Json.JsonConvert.DeserializeObject<DevToolsModels.DevToolsWarningLogMessageContainer>(e.ParameterObjectAsJson).entry;
                }
                catch { }
                if (msg == null)
                    return;

                if (WarningLogMessageSent != null)
                {
                    var args = new WarningMessageEventArgs(
                        msg.LevelValue,
                        msg.text,
                        msg.url);

                    Action eventMethod = () => WarningLogMessageSent(this, args);
                    RaiseEventSafeAsync(eventMethod);
                }
                else
                {
                    // Without a subscriber browser warnings are written to the Warn log instead.
                    _log.WarnFormat($"WebView2 Предупреждение - Текст: \"{msg.text}\", Ссылка: \"{msg.url}\", Тип: \"{msg.level}\"");
                }
            }
        }

        /// <summary>
        /// Событие Runtime.exceptionThrown в браузере (оболочка события WebView2)
        /// </summary>
        private void webViewBrowser_RuntimeExceptionThrown(object sender, CoreWebView2DevToolsProtocolEventReceivedEventArgs e)
        {
            if (e != null && !string.IsNullOrEmpty(e.ParameterObjectAsJson))
            {
                DevToolsModels.DevToolsExceptionDetails msg = null;
                try
                {
                    msg = Newtonsoft.Json.JsonConvert.DeserializeObject<DevToolsModels.DevToolsExceptionDetailsContainer>(e.ParameterObjectAsJson).exceptionDetails;
                }
                catch { }
                if (msg == null)
                    return;

                // The error text prefers the exception description and falls back to its value; it
                // stays empty when the payload has neither.
                var errorText = string.Empty;
                if (msg.exception != null)
                {
                    if (msg.exception.description != null)
                        errorText = msg.exception.description;
                    else if (msg.exception.value != null)
                        errorText = msg.exception.value;
                }

                if (RuntimeExceptionMessageSent != null)
                {
                    if (msg.exception != null)
                    {
                        if (msg.exception.description != null)
                            errorText = msg.exception.description;
                        else if (msg.exception.value != null)
                            errorText = msg.exception.value;
                    }

                    var args = new RuntimeExceptionEventArgs(
                        msg.url,
                        msg.lineNumber,
                        msg.columnNumber,
                        errorText);

                    Action eventMethod = () => RuntimeExceptionMessageSent(this, args);
                    RaiseEventSafeAsync(eventMethod);
                }
                else
                {
                    // Without a subscriber the script error is written to the Error log with its
                    // location.
                    _log.ErrorFormat($"WebView2 Сообщение об ошибке - Текст: \"{errorText}\", Ссылка: \"{msg.url}\", Строка: \"{msg.lineNumber}\", Позиция: \"{msg.columnNumber}\".");
                }
            }
        }

        /// <summary>
        /// Событие остановки процесса браузера (оболочка события WebView2)
        /// </summary>
        private async void CoreWebView2_ProcessFailed(object sender, CoreWebView2ProcessFailedEventArgs e)
        {
            _log.ErrorFormat("Произошла ошибка при работе браузера. Код завершения процесса браузера: {0}, Причина завершения: \"{1}\" \"{2}\"",
                e.ExitCode, ProcessFailedHelper.GetProcessFailedKind(e.ProcessFailedKind), ProcessFailedHelper.GetErrorReason(e.Reason));

            //Востанавливаем браузер
            var obj = _objectForScripting;
            DisposeWebBrowser();
            _objectForScripting = obj;

            Controls.Remove(webViewBrowser);
            // A fresh control is built from the parameters captured in the constructor, since the
            // disposed one cannot be reused.
            webViewBrowser = _recreationHelper.RecreateWebBrowserControl();
            Controls.Add(webViewBrowser);
            webViewBrowser.CoreWebView2InitializationCompleted += webViewBrowser_CoreWebView2InitializationCompleted;

            //Создаем WebView2
            try
            {
                var options = new CoreWebView2EnvironmentOptions("--disable-features=msSmartScreenProtection");
                var environment = await CoreWebView2Environment.CreateAsync(userDataFolder: _userDataDir, options: options);
                await webViewBrowser.EnsureCoreWebView2Async(environment);
            }
            catch (Exception ex)
            {
                _log.Error("Не удалось восстановить браузер WebView2 после сбоя процесса.", ex);
                return;
            }

            //Запоминаем ID процесса для последующего удаления кэша браузера (если будет необходимость)
            _browserProcessID = webViewBrowser.CoreWebView2.BrowserProcessId;

            if (WebBrowserProcessRestarted != null)
                RaiseEventSafeAsync(WebBrowserProcessRestarted);
        }

        /// <summary>
        /// Выполняет делегат указанного события в потоке формы, в которой создан данный компонет.
        /// Применяется для того, чтобы оповестить другие элементы управления в других потоках, что данные событие произошло.
        /// </summary>
        /// <param name="eventMethod">Ссылка на метод, который должен будет отработать по завершении события.</param>
        public void RaiseEventSafeAsync(Action eventMethod)
        {
            // BeginInvoke requires a created handle on this control; the call returns at once and
            // the delegate runs on the UI thread.
            this.BeginInvoke((Action)(() =>
            {
                eventMethod();
            }));
        }

        protected override void Dispose(bool disposing)
        {
            // The browser is disposed first so that its process can begin to exit before the cache
            // cleanup waits for it.
            DisposeWebBrowser();

            // The flag is set only by the background task, so it stays false while the first
            // deletion is still running and a second Dispose call starts another one.
            if (!_browserCacheDeleted)
            {
                DeleteCacheAsync();
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Удаляет каталог кэша браузера с диска после завершения процесса браузера (ожидание не более 10 секунд).
        /// </summary>
        private void DeleteCacheAsync()
        {
            // Runs on a thread-pool task so closing the window is not blocked by the up to ten
            // second wait for the browser process.
            Task.Run(() =>
            {
                //Ожидаем окончания процесса браузера
                Process p = GetProcessById(_browserProcessID);
                // Waits at most 10000 ms; when the process is already gone or the id cannot be
                // resolved, deletion starts immediately and may fail on locked files, which
                // DeleteUserCacheFolder only logs.
                WaitProcessForExit(p, 10000);

                //Удаляем папку само окружения с кэшом браузера
                DeleteUserCacheFolder();

                _browserCacheDeleted = true;
            });
        }

        private void DisposeWebBrowser()
        {
            try
            {
                if (CoreWebView2Available)
                {
                    // The host object is removed only while the browser is still alive; the frames
                    // and the control are disposed in any case.
                    if (_objectForScripting != null)
                    {
                        webViewBrowser.CoreWebView2.RemoveHostObjectFromScript(_objectForScriptingName);
                        _objectForScripting = null;
                    }
                }

                foreach (var frame in Frames)
                    frame.Dispose();
                _framesByNames.Clear();

                // Any exception during teardown is logged and not rethrown, so Dispose and crash
                // recovery continue.
                webViewBrowser.Dispose();
            }
            catch (Exception ex)
            {
                _log.Error("Произошла непредвиденная ошибка при освобождении событий WebView2", ex);
            }
        }

        private Process GetProcessById(uint id)
        {
            try
            {
                // A process id above Int32.MaxValue makes Convert throw, and the method then
                // returns null.
                int iid = Convert.ToInt32(id);
                return GetProcessById(iid);
            }
            catch (Exception)
            {
                return null;
            }
        }

        private Process GetProcessById(int id)
        {
            try
            {
                // ArgumentException means no process with this id is running, which is treated as
                // an already exited browser.
                return Process.GetProcessById(id);
            }
            catch (ArgumentException)
            {
                return null;
            }
            catch (InvalidOperationException ex)
            {
                _log.Error(string.Format("Процесс WebView2 \"{0}\" запущен не текущим процессом. Причина:  {1}", id, ex.Message), ex);
                return null;
            }

        }

        private void WaitProcessForExit(Process p, int timeInMs)
        {
            if (p == null)
                return;
            // A zero or negative timeout means no wait at all rather than an infinite one.
            if (timeInMs <= 0)
                return;

            try
            {
                p.WaitForExit(timeInMs);
            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                _log.Error("Ошибка при ожидании завершении процесса WebView2. Причина: " + ex.Message, ex);
            }
            catch (SystemException ex)
            {
                _log.Error("Ошибка при ожидании завершении процесса WebView2. Причина: " + ex.Message, ex);
            }
        }

        private void DeleteUserCacheFolder()
        {
            try
            {
                // Deletes the whole folder recursively; failures, for example files still locked
                // by the browser, are only logged at Debug level.
                if (Directory.Exists(_userDataDir))
                    Directory.Delete(_userDataDir, true);
            }
            catch (Exception ex)
            {
                _log.Debug($"Удаление папки \"{_userDataDir}\" не удалось завершить по причине " + ex.Message, ex);
            }
        }

        #endregion

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.webViewBrowser = new Microsoft.Web.WebView2.WinForms.WebView2();
            ((System.ComponentModel.ISupportInitialize)(this.webViewBrowser)).BeginInit();
            this.SuspendLayout();
            // 
            // webViewBrowser
            // 
            this.webViewBrowser.AllowExternalDrop = false;
            this.webViewBrowser.CreationProperties = null;
            this.webViewBrowser.DefaultBackgroundColor = System.Drawing.Color.White;
            this.webViewBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webViewBrowser.Location = new System.Drawing.Point(0, 0);
            this.webViewBrowser.Name = "webViewBrowser";
            this.webViewBrowser.Size = new System.Drawing.Size(565, 366);
            this.webViewBrowser.TabIndex = 0;
            this.webViewBrowser.ZoomFactor = 1D;
            // 
            // UCWebView2Container
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Controls.Add(this.webViewBrowser);
            this.Name = "UCWebView2Container";
            this.Size = new System.Drawing.Size(565, 366);
            ((System.ComponentModel.ISupportInitialize)(this.webViewBrowser)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
