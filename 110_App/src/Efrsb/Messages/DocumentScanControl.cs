/*
 * Hosts a WebView2 page loaded from a static folder and registers itself as that page's scripting
 * object under the name external, so page code calls its public methods. Each asynchronous call
 * hands the page a new GUID at once and does its work on a pool thread. Dialogs and repository
 * calls go back to the UI thread through Invoke. The result or error reaches the page through a
 * script function called with that GUID. Initialize must run before page calls, because it sets
 * the repository and folder code and starts the first navigation. Scan paths leave as URIs and
 * come back in as local paths.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using GARTARO.FileStore.Forms.Interfaces;
using App.Browsing;
using App.Grid;
using App.Resources;
using Newtonsoft.Json;
using OBVEVO.Domain.DocumentScans;
using log4net;

namespace Efrsb.Messages
{
    /// <summary>
    /// Элемент управления сканированием документов
    /// </summary>
    [ComVisible(true)]
    public class DocumentScanControl : UserControl, IDocumentScanExternal
    {
        /// <summary>
        /// Логер
        /// </summary>
        private static readonly ILog m_log = LogManager.GetLogger(typeof(DocumentScanControl));

        #region Объявление переменных
        /// <summary>
        /// Set once by Initialize; it keeps a second call from subscribing to the restart event and
        /// navigating again.
        /// </summary>
        private bool _IsInit;
        /// <summary>
        /// Родительская форма
        /// </summary>
        private Form m_topForm;
        /// <summary>
        /// Сервис работы с файлами
        /// </summary>
        private IScanRepository m_service;
        /// <summary>
        /// Код папки с файлами
        /// </summary>
        private string m_folderCode;
        /// <summary>
        /// Путь к папке со статическими файлами воб-формы
        /// </summary>
        private readonly string m_staticDirectory;
        /// <summary>
        /// Браузер
        /// </summary>
        private UCWebView2Container m_webBrowser;
        /// <summary>
        /// Контейнер для элементов управления
        /// </summary>
        private IContainer components;
        #endregion

        /// <summary>
        /// Событие кнопки "Ввод"
        /// </summary>
        private event Action m_keyEnterEvent;
        /// <summary>
        /// Событие кнопки "Отмена"
        /// </summary>
        private event Action m_keyEscapeEvent;

        public bool IsInitialized()
        {
            return this._IsInit;
        }

        private void SetIsInitialized(bool sender_)
        {
            this._IsInit = sender_;
        }

        /// <summary>
        /// Подписка на событие кнопки "Ввод"
        /// </summary>
        public void AddKeyEnterHandler(Action handler)
        {
            // Handlers run synchronously inside OnKeyEnter.
            this.m_keyEnterEvent += handler;
        }

        /// <summary>
        /// Отписка от события кнопки "Ввод"
        /// </summary>
        public void RemoveKeyEnterHandler(Action handler)
        {
            this.m_keyEnterEvent -= handler;
        }

        /// <summary>
        /// Подписка на событие кнопки "Отмена"
        /// </summary>
        public void AddKeyEscapeHandler(Action handler)
        {
            this.m_keyEscapeEvent += handler;
        }

        /// <summary>
        /// Отписка от события кнопки "Отмена"
        /// </summary>
        public void RemoveKeyEscapeHandler(Action handler)
        {
            this.m_keyEscapeEvent -= handler;
        }

        #region Конструторы

        /// <summary>
        /// Конструктор
        /// </summary>
        public DocumentScanControl()
        {
            // The static page folder is built under the application base directory from three
            // StringTable values; each navigation turns it into a file URI.
            m_staticDirectory =
	            System.IO.Path.Combine(
		            AppDomain.CurrentDomain.BaseDirectory, StringTable.bJd(), StringTable.CIe(), StringTable.CIi());

            InitializeComponent();
        }

        #endregion

        #region Private

        private void DocumentScanWebControl_Load(object sender, EventArgs e)
        {
            // ParentForm is null when no form contains the control, so TopLevelControl is tried;
            // m_topForm stays null until Load runs and is the owner for dialogs and repository
            // calls.
            m_topForm = ParentForm ?? TopLevelControl as Form;
        }

        #endregion

        #region Public

        /// <summary>
        /// Инициализация элемента управления
        /// </summary>
        public void Initialize(IScanRepository service, string folderCode = null)
        {
            // Fast check without the lock; the second check inside lets only one of two racing
            // callers subscribe and navigate.
            if (IsInitialized() == true)
                return;

            lock (this)
            {
                if (IsInitialized() == true)
                    return;

                // Запоминаем сервис и код папки
                m_service = service;
                m_folderCode = folderCode;

	            // Subscribed only once because of the initialized flag; a repeat subscription
	            // would reload the page twice per restart.
	            m_webBrowser.WebBrowserProcessRestarted += WebBrowserOnProcessRestarted;
                // Set before Navigate so the scripting object is in place when the page loads.
                m_webBrowser.ObjectForScriptng = this;
                m_webBrowser.Navigate(new Uri(m_staticDirectory).ToString());

                // Set only after navigation has started without throwing.
                SetIsInitialized(true);
            }
        }

        /// <summary>
        /// Перезагрузка браузера
        /// </summary>
        public void Reload()
        {
            // Reloads the same static page without assigning the scripting object again.
            m_webBrowser.Navigate(new Uri(m_staticDirectory).ToString());
        }

        private void WebBrowserOnProcessRestarted()
        {
			// After the browser process restarts, the scripting object is assigned again before
			// the page reloads.
			m_webBrowser.ObjectForScriptng = this;
	        m_webBrowser.Navigate(new Uri(m_staticDirectory).ToString());
        }

        #endregion

        #region JS Functions

        /// <summary>
        /// Удалить документ
        /// </summary>
        /// <param name="document">Документ для удаления</param>
        /// <returns></returns>
        public string DeleteDocument(string document)
        {
            // Returned to the page at once; the same GUID goes to the callback script later so the
            // page can match the result to its request.
            var guid = Guid.NewGuid();

            Task.Run(() =>
            {
                // The JSON holds one DocumentScan whose FilePath arrives as a URI; it becomes a
                // local path before the repository call.
                var deleteDocument = JsonConvert.DeserializeObject<DocumentScan>(document);
                ScanPathNormalizer.ToLocalScan(deleteDocument);

                // Invoke runs ListScans on the UI thread with m_topForm as owner and blocks this
                // pool thread until it returns.
                var deletedDocument = (DocumentScanList)Invoke(
                    new Func<DocumentScan, IWin32Window, DocumentScanList>(m_service.ListScans),
                    deleteDocument, m_topForm);
                // Paths in the returned list become URIs again before the list is serialized for
                // the page.
                ScanPathNormalizer.NormalizeScanList(deletedDocument);

                return JsonConvert.SerializeObject(deletedDocument);
            })
            .ContinueWith(task => OnTaskFinished(guid.ToString(), task, StringTable.dZj()));

            return guid.ToString();
        }

        /// <summary>
        /// Получить данные о сканируемых документах
        /// </summary>
        /// <returns></returns>
        public string GetViewContent()
        {
            var guid = Guid.NewGuid();

            Task.Run(() =>
            {
                // Called on the pool thread without Invoke; the returned DocumentScanList is
                // normalized and serialized.
                var documentScanList = m_service.Name();
                ScanPathNormalizer.NormalizeScanList(documentScanList);

                return JsonConvert.SerializeObject(documentScanList);
            })
            .ContinueWith(task => OnTaskFinished(guid.ToString(), task, StringTable.dZK()));

            return guid.ToString();
        }

        /// <summary>
        /// Открыть папку с документами
        /// </summary>
        public void OpenFolder()
        {
            // Runs synchronously on the caller's thread with m_topForm as owner and reports
            // nothing back to the page.
            m_service.Refresh(m_topForm);
        }

        /// <summary>
        /// Добавить файлы в папку
        /// </summary>
        /// <returns></returns>
        public string ShowAddDocumentDialog()
        {
            var guid = Guid.NewGuid();

            Task.Run(() =>
            {
                // Invoke moves ShowScanDialog onto the UI thread; this pool thread waits until the
                // dialog closes.
                var documentScanList = Invoke(new Func<DocumentScanList>(ShowScanDialog)) as DocumentScanList;

                if (documentScanList != null)
                {
                    ScanPathNormalizer.NormalizeScanList(documentScanList);
                    return JsonConvert.SerializeObject(documentScanList);
                }

                // A dialog that does not return OK gives null, which the success branch passes on
                // to the page as the result.
                return null;
            })
            .ContinueWith(task => OnTaskFinished(guid.ToString(), task, StringTable.dZk()));

            return guid.ToString();
        }

        /// <summary>
        /// Показать диалоговое окно добавления файлов в папку
        /// </summary>
        /// <returns></returns>
        private DocumentScanList ShowScanDialog()
        {
            // The dialog is disposed after DocumentScans is read, whatever the dialog result.
            using (var dialog = new WebViewScanDialog(m_service, m_folderCode))
            {
                if (dialog.ShowDialog(m_topForm) == DialogResult.OK)
                {
                    return dialog.DocumentScans();
                }

                return null;
            }
        }

        /// <summary>
        /// Показать сообщение с выбором да или нет
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        public string ShowYesNo(string message)
        {
            var guid = Guid.NewGuid();

            // No message is passed to OnTaskFinished here, so a failure shows and logs the
            // exception's own text.
            Task.Run(() =>
            {
                // AskYesNo runs on the UI thread through Invoke; its bool becomes the task result
                // sent to the page.
                return (bool)Invoke(new Func<bool>(() =>
                {
                    return MessageDialogs.AskYesNo(m_topForm, message);
                }));
            })
            .ContinueWith(task => OnTaskFinished(guid.ToString(), task));

            return guid.ToString();
        }

        /// <summary>
        /// Нажата кнопка "Ввод"
        /// </summary>
        public void OnKeyEnter()
        {
            // With no subscribers, nothing happens.
            m_keyEnterEvent?.Invoke();
        }

        /// <summary>
        /// Нажата кнопка "Отмена"
        /// </summary>
        public void OnKeyEscape()
        {
            m_keyEscapeEvent?.Invoke();
        }

        #endregion

        #region Utils

        /// <summary>
        /// Обработка успешного завершения задачи
        /// </summary>
        private void OnTaskFinished<T>(Guid guid, Task<T> task, string msg = null)
        {
            // Converts the GUID to a string and delegates to the string overload.
            OnTaskFinished<T>(guid.ToString(), task, msg);
        }

        /// <summary>
        /// Обработка успешного завершения задачи
        /// </summary>
        private void OnTaskFinished<T>(string guid, Task<T> task, string msg = null)
        {
            // The continuation runs for both outcomes; a faulted task takes the error branch, and
            // any other task has its Result read.
            if (task.IsFaulted == true)
            {
                // The caller's message wins; the inner exception text is used only when msg is
                // null or empty.
                if (String.IsNullOrEmpty(msg) == true)
                    msg = task.Exception.InnerException.Message;

                // The error is shown in a dialog and logged, then sent to the page with the
                // exception's own text even when a custom message was shown.
                OnShowException(msg, task.Exception.InnerException);
                m_log.Error(msg, task.Exception.InnerException);
                ExecuteScript(StringTable.CIG(), guid, task.Exception.InnerException.Message);
            }
            else
            {
                // Result is a JSON string, a bool or null, passed unchanged as a script argument
                // together with the GUID.
                ExecuteScript(StringTable.CIg(), guid, task.Result);
            }
        }

        /// <summary>
        /// Показать сообщение об ошибке
        /// </summary>
        private void OnShowException(string msg, Exception exception)
        {
            // OnTaskFinished runs in a task continuation, so Invoke moves the error dialog to the
            // UI thread; the control itself is the owner, not m_topForm.
            Invoke(new Action(() => MessageDialogs.ShowErrorWithOwner(this, msg, exception)));
        }

        /// <summary>
        /// Выполнить скрипт
        /// </summary>
        private void ExecuteScript(string functionName, params object[] args)
        {
            // Results that arrive after the control is disposing, disposed or without a handle are
            // dropped.
            if (this.IsDisposed == true || this.Disposing == true || this.IsHandleCreated == false)
                return;

            // The same applies when the browser has no handle or is already disposed.
            if (m_webBrowser.IsHandleCreated == false || m_webBrowser.IsDisposed == true)
                return;

            // JavascriptCodeHelper builds the call text from the function name and its arguments.
            var script = JavascriptCodeHelper.GetJavascriptCode(functionName, args);

            ExecuteScript(script);

        }

        /// <summary>
        /// Выполнить скрипт
        /// </summary>
        private void ExecuteScript(string script)
        {
            m_webBrowser.InvokeScript(script);
        }

        #endregion

        #region IDisposable Support

        protected override void Dispose(bool disposing)
        {
            // Clearing both events first drops every key handler, so the disposed control no
            // longer holds its subscribers.
            this.m_keyEnterEvent = null;
            this.m_keyEscapeEvent = null;

            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
	        this.m_webBrowser = new UCWebView2Container();
	        this.SuspendLayout();
	        // 
	        // m_webBrowser
	        // 
	        this.m_webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
	        this.m_webBrowser.IsAvailableBrowserWarnMessages = false;
	        this.m_webBrowser.IsAvailableConsoleMessages = true;
	        this.m_webBrowser.IsAvailableRuntimeErrorMessages = true;
	        this.m_webBrowser.IsBuiltInErrorPageEnabled = false;
	        this.m_webBrowser.IsWebBrowserContextMenuAvailable = false;
	        this.m_webBrowser.Location = new System.Drawing.Point(0, 0);
	        this.m_webBrowser.Margin = new System.Windows.Forms.Padding(0);
	        this.m_webBrowser.Name = "m_webBrowser";
	        this.m_webBrowser.ObjectForScriptingName = "external";
	        this.m_webBrowser.Size = new System.Drawing.Size(500, 300);
	        this.m_webBrowser.TabIndex = 0;
	        this.m_webBrowser.UserAgent = "Feedback (Windows NT x86)";
	        // 
	        // DocumentScanControl
	        // 
	        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
	        this.Controls.Add(this.m_webBrowser);
	        this.Margin = new System.Windows.Forms.Padding(0);
	        this.Name = "DocumentScanControl";
	        this.Size = new System.Drawing.Size(500, 300);
	        this.Load += new System.EventHandler(this.DocumentScanWebControl_Load);
	        this.ResumeLayout(false);
        }
        #endregion
    }
}
