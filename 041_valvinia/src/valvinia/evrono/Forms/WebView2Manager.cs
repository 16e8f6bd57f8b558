/*
 * Creates and tears down a WebView2 browser for a WinForms control, giving each initialization its
 * own new user data folder under a fixed cache path inside the supplied application data
 * directory. InitializeAsync builds the browser arguments, creates the session folder, creates a
 * CoreWebView2Environment on it, binds the control and then applies settings. The Set*Handler
 * methods must be called after that, because each returns silently while CoreWebView2 is null;
 * they wrap caller callbacks so exceptions are logged, and keep the wrappers in fields so Dispose
 * can detach them. Dispose detaches handlers, disposes the control, waits up to five seconds for
 * the browser process to exit and only then deletes the session folders through Cleanup.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading.Tasks;
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using log4net;

namespace valvinia.evrono.Forms
{
    /// <summary>
    /// Управляет созданием и жизненным циклом WebView2 для предотвращения
    /// проблем с временными файлами и блокировками процессов.
    /// </summary>
    public class WebView2Manager : IDisposable
    {
        /// <summary>
        /// One static logger shared by every instance of the manager.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(WebView2Manager));

        private readonly string _appDataDir;
        /// <summary>
        /// Parent of all session folders; each is created directly inside it by
        /// GetOrCreateUserDataDirectory.
        /// </summary>
        private readonly string _cacheFolder;
        /// <summary>
        /// Set by InitializeAsync and cleared by Dispose; GetStatus reports NotInitialized while it
        /// is null.
        /// </summary>
        private CoreWebView2Environment _environment;
        /// <summary>
        /// The control passed to InitializeAsync; settings and all handler setters reach
        /// CoreWebView2 through this field.
        /// </summary>
        private WebView2 _webView2;
        /// <summary>
        /// Every session folder this instance has created. Each InitializeAsync call that gets past
        /// folder creation adds one entry, and Cleanup deletes and then empties the list.
        /// </summary>
        private readonly List<string> _tempDirectories = new List<string>();
        /// <summary>
        /// Set once by Dispose; after that InitializeAsync throws and GetStatus returns Disposed.
        /// </summary>
        private bool _isDisposed = false;

        /// <summary>
        /// The wrapping delegates are kept because event removal needs the same delegate instance
        /// that was added; a newly built lambda would not match, so the -= in UnsubscribeHandlers
        /// would remove nothing.
        /// </summary>
        private EventHandler<CoreWebView2DownloadStartingEventArgs> _downloadStarting;
        private EventHandler<CoreWebView2NavigationStartingEventArgs> _navigationStarting;
        private EventHandler<CoreWebView2NavigationCompletedEventArgs> _navigationCompleted;
        private EventHandler<CoreWebView2WebMessageReceivedEventArgs> _scriptErrorReceived;

        /// <summary>
        /// Инициализирует новый экземпляр WebView2Manager.
        /// </summary>
        /// <param name="appDataDir">Путь к папке ApplicationData.</param>
        public WebView2Manager(string appDataDir)
        {
            // Null is rejected here, before any path is built.
            _appDataDir = appDataDir ?? throw new ArgumentNullException(nameof(appDataDir));
            // Only the path is computed; no folder exists until GetOrCreateUserDataDirectory runs.
            _cacheFolder = Path.Combine(appDataDir, "EvvoTo", "AMA", "WebView2_Cache");
            _log.Debug($"Создан WebView2Manager, базовая папка: {_cacheFolder}");
        }

        /// <summary>
        /// Инициализирует WebView2 с правильной конфигурацией.
        /// </summary>
        /// <param name="webView2">Существующий WebView2 контрол.</param>
        /// <returns>Инициализированный WebView2.</returns>
        public async Task<WebView2> InitializeAsync(WebView2 webView2, ushort operation)
        {
            // Checked before the argument, so a disposed manager throws ObjectDisposedException
            // even when the control is null.
            if (_isDisposed)
                throw new ObjectDisposedException(nameof(WebView2Manager));

            if (webView2 == null)
                throw new ArgumentNullException(nameof(webView2));

            try
            {
                // Stored before anything that can fail, so after a failed first initialization
                // GetStatus sees a control but no environment and reports NotInitialized, and
                // Dispose still disposes the control.
                _webView2 = webView2;
                _log.Info("Начало инициализации WebView2");

                // Конфигурация WebView2
                var environmentOptions = CreateEnvironmentOptions(operation);

                // Получаем или создаем папку для данных
                string userDataFolder = GetOrCreateUserDataDirectory();
                _log.Info($"Инициализация CoreWebView2Environment, папка данных: {userDataFolder}");
                // A null browser folder lets the installed WebView2 Runtime be located. Because
                // the user data folder is new for every call, this environment never shares a
                // profile folder with an earlier session.
                _environment = await CoreWebView2Environment.CreateAsync(null, userDataFolder, environmentOptions);

                _log.Debug("CoreWebView2Environment создан успешно");

                // Инициализируем WebView2 с этим окружением
                await webView2.EnsureCoreWebView2Async(_environment);
                // EnsureCoreWebView2Async must complete before settings are touched, because
                // ConfigureWebView2Settings throws InvalidOperationException while CoreWebView2 is
                // still null.
                _log.Debug("WebView2 связан с окружением");



                // Настройка WebView2
                ConfigureWebView2Settings();

                _log.Info("WebView2 успешно инициализирован");
                return webView2;
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при инициализации WebView2", ex);
                // Every failure is wrapped here, including the WebView2InitializationException
                // from GetOrCreateUserDataDirectory, which then ends up nested one level deeper as
                // InnerException. A folder that was created before a later step failed stays in
                // _tempDirectories and is removed by Cleanup.
                throw new WebView2InitializationException("Не удалось инициализировать WebView2", ex);
            }
        }

        /// <summary>
        /// Создает опции окружения WebView2.
        /// </summary>
        private CoreWebView2EnvironmentOptions CreateEnvironmentOptions(ushort operation)
        {
            

            // Базовые аргументы браузера
            var browserArgs = new List<string>();

            // All switches are joined with spaces into the single additionalBrowserArguments
            // string below. --disable-features takes a comma-separated list, so several features
            // share one switch.
            browserArgs.Add("--disable-features=VizDisplayCompositor,msSmartScreenProtection,DownloadWarnings");
            browserArgs.Add("--disable-background-timer-throttling");
            browserArgs.Add("--disable-background-networking");
            browserArgs.Add("--disable-renderer-backgrounding");

            // Отключаем ненужные функции
            browserArgs.Add("--disable-ipc-flooding-protection");
            browserArgs.Add("--disable-background-mode");

            // No entry contains a space, so joining with single spaces needs no quoting.
            string browserArgsString = string.Join(" ", browserArgs);
            // The options returned next leave language and target browser version null, so runtime
            // defaults apply, and turn off single sign-on with the OS primary account.
            _log.Debug($"WebView2 опции: {browserArgsString}");

            // CoreWebView2EnvironmentOptions создает окружение
            return new CoreWebView2EnvironmentOptions(
                additionalBrowserArguments: browserArgsString,
                language: null,
                targetCompatibleBrowserVersion: null,
                allowSingleSignOnUsingOSPrimaryAccount: false,
                customSchemeRegistrations: null);
        }

        /// <summary>
        /// Получает или создает папку для пользовательских данных WebView2.
        /// </summary>
        private string GetOrCreateUserDataDirectory()
        {
            try
            {
                // ИСПОЛЬЗУЕМ УНИКАЛЬНУЮ ПАПКУ ДЛЯ КАЖДОЙ СЕССИИ
                // Это предотвращает конфликты доступа
                string sessionId = DateTime.Now.ToString("yyyyMMdd_HHmmssfff");
                // Two managers started in the same millisecond would get the same timestamp, so
                // the first eight characters of a new GUID are appended; the "N" format has no
                // hyphens, so those characters are all hex digits.
                string uniqueId = Guid.NewGuid().ToString("N").Substring(0, 8);

                // The name has the form session_<date>_<time to milliseconds>_<8 hex digits>.
                // CreateDirectory also creates any missing parent folders of the cache path, and
                // the folder is added to the list only after it has been created.
                string uniqueUserDataFolder = Path.Combine(_cacheFolder, $"session_{sessionId}_{uniqueId}");

                // Создаем папку
                Directory.CreateDirectory(uniqueUserDataFolder);

                // Добавляем в список для последующей очистки
                _tempDirectories.Add(uniqueUserDataFolder);

                _log.Debug($"Создана папка для WebView2 данных: {uniqueUserDataFolder}");
                return uniqueUserDataFolder;
            }
            catch (Exception ex)
            {
                _log.Error("Не удалось создать папку для WebView2 данных", ex);
                throw new WebView2InitializationException("Не удалось создать папку для данных WebView2", ex);
            }
        }

        /// <summary>
        /// Конфигурирует настройки WebView2.
        /// </summary>
        private void ConfigureWebView2Settings()
        {
            // Only reached from InitializeAsync after EnsureCoreWebView2Async; if it throws,
            // InitializeAsync wraps the exception.
            if (_webView2?.CoreWebView2 == null)
                throw new InvalidOperationException("WebView2 не инициализирован");

            var settings = _webView2.CoreWebView2.Settings;

            // Базовые настройки
            settings.AreHostObjectsAllowed = true;

            // DevTools and browser accelerator keys are each set inside their own empty catch, so
            // if one setter throws, the remaining settings are still applied.
            try
            {
                settings.AreDevToolsEnabled = false;
            }
            catch { }

            try
            {
                settings.AreBrowserAcceleratorKeysEnabled = false;
            }
            catch { }

            // Включаем необходимые функции
            settings.IsWebMessageEnabled = true;
            // Web messages stay enabled because SetScriptErrorHandler listens on
            // WebMessageReceived; the status bar and the default context menus are hidden.
            settings.IsStatusBarEnabled = false;

            // Контекстное меню
            settings.AreDefaultContextMenusEnabled = false;

            settings.AreHostObjectsAllowed = true;

            _log.Debug("Настройки WebView2 применены");
        }

        /// <summary>
        /// Устанавливает обработчик загрузки файлов.
        /// </summary>
        public void SetDownloadHandler(Action<CoreWebView2DownloadStartingEventArgs> handler)
        {
            // Returns without subscribing if the control is not initialized or the handler is
            // null, so call it after InitializeAsync.
            if (_webView2?.CoreWebView2 == null || handler == null)
                return;

            // The caller's exceptions are logged and swallowed here, so they never propagate out
            // of the WebView2 event.
            _downloadStarting = (sender, args) =>
            {
                try
                {
                    _log.Debug("Загрузка файла инициирована");
                    handler(args);
                }
                catch (Exception ex)
                {
                    _log.Error("Ошибка в обработчике загрузки файлов", ex);
                }
            };

            _webView2.CoreWebView2.DownloadStarting += _downloadStarting;
        }

        /// <summary>
        /// Устанавливает обработчик навигации.
        /// </summary>
        public void SetNavigationHandlers(Action<string> navigationStarting = null, Action<bool> navigationCompleted = null)
        {
            // Both callbacks are optional and subscribed independently; a null one leaves its
            // event untouched.
            if (_webView2?.CoreWebView2 == null)
                return;

            if (navigationStarting != null)
            {
                _navigationStarting = (sender, args) =>
                {
                    try
                    {
                        _log.Debug($"Навигация началась: {args.Uri}");
                        // Only the target URI is forwarded, not the event args, so the callback
                        // cannot cancel the navigation.
                        navigationStarting(args.Uri);
                    }
                    catch (Exception ex)
                    {
                        _log.Error("Ошибка в обработчике начала навигации", ex);
                    }
                };

                _webView2.CoreWebView2.NavigationStarting += _navigationStarting;
            }

            if (navigationCompleted != null)
            {
                _navigationCompleted = (sender, args) =>
                {
                    try
                    {
                        _log.Debug($"Навигация завершена: {(args.IsSuccess ? "успешно" : "с ошибкой")}");
                        // Only the success flag is forwarded; the caller gets no error status.
                        navigationCompleted(args.IsSuccess);
                    }
                    catch (Exception ex)
                    {
                        _log.Error("Ошибка в обработчике завершения навигации", ex);
                    }
                };

                _webView2.CoreWebView2.NavigationCompleted += _navigationCompleted;
            }
        }

        /// <summary>
        /// Устанавливает обработчик ошибок JavaScript.
        /// </summary>
        public void SetScriptErrorHandler(Action<string> scriptErrorHandler)
        {
            // Same precondition as the other setters: nothing is subscribed before initialization
            // or with a null callback.
            if (_webView2?.CoreWebView2 == null || scriptErrorHandler == null)
                return;

            try
            {
                // В версии 1.0.1418.22 нет ScriptDialogOpening
                // Используем WebMessageReceived для отлова ошибок
                _log.Debug("Обработчик ошибок JavaScript пропущен (не поддерживается в WebView2 v1.0.1418.22)");

                // A web message counts as an error report if its JSON text contains
                // "type":"error", or contains the word error in any letter case. Example:
                // {"type":"error","text":"x"} passes the first test, and {"msg":"Error loading"}
                // passes only the second.
                _scriptErrorReceived = (sender, args) =>
                {
                    try
                    {
                        var message = args.WebMessageAsJson;
                        if (message.Contains("\"type\":\"error\"") || message.ToLower().Contains("error"))
                        {
                            scriptErrorHandler(message);
                        }
                    }
                    catch (Exception ex)
                    {
                        _log.Error("Ошибка при обработке сообщения от JavaScript", ex);
                    }
                };

                // The outer try guards only the subscription; a failure there is logged as a
                // warning and the method returns normally.
                _webView2.CoreWebView2.WebMessageReceived += _scriptErrorReceived;
            }
            catch (Exception ex)
            {
                _log.Warn("Не удалось установить обработчик ошибок JavaScript", ex);
            }
        }

        /// <summary>
        /// Получает текущую версию WebView2 Runtime.
        /// </summary>
        public string GetRuntimeVersion()
        {
            try
            {
                // Static query with default browser folder and options, so it works without
                // InitializeAsync having run.
                string version = CoreWebView2Environment.GetAvailableBrowserVersionString(null, null);
                _log.Info($"WebView2 Runtime версия: {version}");
                return version;
            }
            catch (Exception ex)
            {
                _log.Warn("Не удалось получить версию WebView2 Runtime", ex);
                // Failure is reported as a return value rather than an exception: "Unknown - "
                // followed by the exception message.
                return "Unknown - " + ex.Message;
            }
        }

        /// <summary>
        /// Проверяет состояние WebView2.
        /// </summary>
        public WebView2Status GetStatus()
        {
            // The checks run in order and the first one that matches decides the result; after
            // Dispose the result is Disposed even though the environment and control are also
            // null.
            if (_isDisposed)
                return WebView2Status.Disposed;

            if (_environment == null)
                return WebView2Status.NotInitialized;

            if (_webView2 == null)
                return WebView2Status.ControllerNotSet;

            if (_webView2.CoreWebView2 == null)
                return WebView2Status.CoreNotInitialized;

            return WebView2Status.Ready;
        }

        /// <summary>
        /// Очищает временные файлы и ресурсы.
        /// </summary>
        public void Cleanup()
        {
            // Every exception is logged and swallowed, so Cleanup never throws. The list is
            // cleared at the end, so a second call finds nothing, and a folder whose deletion
            // failed is dropped from the list as well and is not retried.
            try
            {
                _log.Debug("Начало очистки ресурсов WebView2");

                // Удаляем временные папки
                foreach (string folder in _tempDirectories)
                {
                    // Folders that no longer exist are skipped without logging.
                    if (Directory.Exists(folder))
                    {
                        try
                        {
                            // The recursive delete removes the whole browser profile tree. Dispose
                            // calls Cleanup only after the browser process has exited, because
                            // files still open in that process can make the delete fail.
                            Directory.Delete(folder, recursive: true);
                            _log.Debug($"Удалена временная папка: {folder}");
                        }
                        catch (Exception ex)
                        {
                            _log.Warn($"Не удалось удалить папку {folder}", ex);
                        }
                    }
                }

                _tempDirectories.Clear();

                _log.Debug("Очистка ресурсов WebView2 завершена");
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при очистке ресурсов WebView2", ex);
            }
        }

        /// <summary>
        /// Освобождает ресурсы.
        /// </summary>
        public void Dispose()
        {
            // Guarded so that a second call does nothing.
            if (!_isDisposed)
            {
                // Set first, so the manager counts as disposed even if the teardown below throws.
                _isDisposed = true;

                if (_webView2 != null)
                {
                    try
                    {
                        // Handlers and the browser process are read while the control is still
                        // alive, before it is disposed below.
                        var core = _webView2.CoreWebView2;
                        Process browserProcess = null;

                        if (core != null)
                        {
                            UnsubscribeHandlers(core);
                            // TryGetProcess returns null when the process has already exited,
                            // which lets Cleanup run at once.
                            browserProcess = TryGetProcess(core.BrowserProcessId);
                        }

                        _webView2.Dispose();
                        _webView2 = null;
                        _environment = null;

                        // Forces a collection and waits for pending finalizers before the exit
                        // wait and the folder deletion.
                        GC.Collect();
                        GC.WaitForPendingFinalizers();

                        // Waits at most 5000 ms. If the process is still running, the folders stay
                        // on disk and in _tempDirectories, so a later explicit Cleanup call can
                        // still delete them.
                        if (browserProcess == null || browserProcess.WaitForExit(5000))
                        {
                            Cleanup();
                        }
                        else
                        {
                            _log.Warn("Слишком долго завершается процесс WebView2");
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any teardown failure is only logged, so Dispose does not throw from
                        // here.
                        _log.Warn("Ошибка при освобождении WebView2", ex);
                    }

                    // Repeated outside the try so the reference is dropped even when disposal
                    // threw.
                    _webView2 = null;
                }

                // Cleared even when no control was ever set.
                _environment = null;
                _log.Debug("WebView2Manager освобожден");
            }
        }

        /// <summary>
        /// Removes the exact delegate instances stored by the Set*Handler methods. It then nulls
        /// the fields whether or not removal threw, so no later path tries to remove them again.
        /// </summary>
        private void UnsubscribeHandlers(CoreWebView2 core)
        {
            try
            {
                if (_downloadStarting != null)
                    core.DownloadStarting -= _downloadStarting;
                if (_navigationStarting != null)
                    core.NavigationStarting -= _navigationStarting;
                if (_navigationCompleted != null)
                    core.NavigationCompleted -= _navigationCompleted;
                if (_scriptErrorReceived != null)
                    core.WebMessageReceived -= _scriptErrorReceived;
            }
            catch (Exception ex)
            {
                _log.Warn("Не удалось отписаться от событий WebView2", ex);
            }

            _downloadStarting = null;
            _navigationStarting = null;
            _navigationCompleted = null;
            _scriptErrorReceived = null;
        }

        /// <summary>
        /// GetProcessById throws ArgumentException when no running process has the id, and this
        /// method turns that into null. The uint id is cast to int for that API.
        /// </summary>
        private static Process TryGetProcess(uint processId)
        {
            try
            {
                return Process.GetProcessById((int)processId);
            }
            catch (ArgumentException)
            {
                return null;
            }
        }
    }

    /// <summary>
    /// Исключение при инициализации WebView2.
    /// </summary>
    public class WebView2InitializationException : Exception
    {
        /// <summary>
        /// Thrown by InitializeAsync for any initialization failure; this file uses the
        /// two-argument form, which keeps the cause as InnerException.
        /// </summary>
        public WebView2InitializationException(string message) : base(message) { }
        public WebView2InitializationException(string message, Exception inner) : base(message, inner) { }
    }
}
