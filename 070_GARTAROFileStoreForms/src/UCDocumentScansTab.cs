/*
 * Embeds the document-scans page in a WebView2 container and exposes the control to the page's
 * script as "external". Init must be called to attach the controller and load the page; nothing is
 * loaded before that. Page calls such as DeleteDocument, GetViewContent and ShowAddDocumentDialog
 * return a task id at once, do their work on a thread-pool task and answer through
 * window.externalObj.success or fail with that id. Paths go to the page as file URLs and are
 * turned back into local paths before they reach the controller, and adding a document opens
 * AddSimpleDocumentForm modally with the same controller.
 */
using GARTARO.FileStore.Core.Interfaces;
using GARTARO.FileStore.Forms.Interfaces;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using OBVEVO.Common.CS;
using OBVEVO.Domain.DocumentScans;

namespace GARTARO.FileStore.Forms
{
    [ComVisible(true)]
    public partial class UCDocumentScansTab : UserControl, IDocumentScanExternal
    {
        private ILog _log = LogManager.GetLogger(typeof(UCDocumentScansTab));
        /// <summary>
        /// Local page path, turned into a file URL on each navigation.
        /// </summary>
        readonly string _formURL = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", "documentScansPreview.index.html");

        /// <summary>
        /// Owner for dialogs, set in the Load handler.
        /// </summary>
        Form _parentForm;
        IDocumentScanController _controller;

        /// <summary>
        /// Set only inside Init once navigation has started; later Init calls then return at once.
        /// </summary>
        public bool IsInitialized { get; private set; } = false;

        /// <summary>
        /// Passed to AddSimpleDocumentForm as its preset document type; may be null.
        /// </summary>
        string _filteredDocType;

        /// <summary>
        /// Raised when the page calls OnKeyEnter or OnKeyEscape.
        /// </summary>
        public event Action KeyEnterPressed;
        public event Action KeyEscapePressed;

        public UCDocumentScansTab()
        {
            InitializeComponent();
        }

        private void UCDocumentScansTab_Load(object sender, EventArgs e)
        {
            // When ParentForm is null the top-level control is tried; if that is not a Form
            // either, dialogs get a null owner.
            _parentForm = ParentForm ?? TopLevelControl as Form;
        }

        public void Init(IDocumentScanController controller, string filteredDocType = null)
        {
            // Unlocked fast path; the flag is checked again under the lock so two racing calls
            // cannot both attach the handler and navigate.
            if (IsInitialized)
            {  // При нажатии кнопки по идее только 1 раз вызывается
                return;
            }

            lock (this) // Но на всякий случай ещё сделаем, чтобы точно только 1 раз
            {
                if (IsInitialized)
                {  // При нажатии кнопки по идее только 1 раз вызывается
                    return;
                }

                _controller = controller;
                _filteredDocType = filteredDocType;

                browser.WebBrowserProcessRestarted += Browser_WebBrowserProcessRestarted;
                browser.ObjectForScriptng = this;
                browser.Navigate(new Uri(_formURL).ToString());
                // Set last, after the handler and the script object are in place.
                IsInitialized = true;
            }
        }
        /// <summary>
        /// Reloads the same page; the script object and restart handler set in Init stay attached.
        /// </summary>
        public void RefreshPage()
        {
            browser.Navigate(new Uri(_formURL).ToString());
        }

        /// <summary>
        /// After the browser process restarts, the page starts anew, so the script object is set
        /// again and the page is re-navigated.
        /// </summary>
        private void Browser_WebBrowserProcessRestarted()
        {
            browser.ObjectForScriptng = this;
            browser.Navigate(new Uri(_formURL).ToString());
        }

        public string DeleteDocument(string documentJson)
        {
            Guid taskId = Guid.NewGuid();

            Task.Run(() =>
            {
                // Runs on the thread pool; bad JSON or a controller exception faults the task and
                // is shown, logged and reported through fail.
                var documentToDelete = JsonConvert.DeserializeObject<DocumentScan>(documentJson);
                // The page holds the paths as the tab listed them, as file URLs, and reads the answer as JSON.
                PathToWebConverter.ConvertURLToPath(documentToDelete);
                var documents = _controller.DeleteDocument(documentToDelete);
                PathToWebConverter.ConvertPathToURL(documents);
                // A null result reaches the page as null rather than as the JSON text "null".
                return documents is null ? null : JsonConvert.SerializeObject(documents);
            })
                .ContinueWith(t => SendResponseToBrowser(taskId, t, "Произошла ошибка при удалении документа."));

            return taskId.ToString();
        }

        public string GetViewContent()
        {
            Guid taskId = Guid.NewGuid();
            Task.Run(() =>
            {
                // ConvertPathToURL leaves a null list as is, and Json.NET then serializes it as
                // "null".
                var list = _controller.LoadDocuments();
                PathToWebConverter.ConvertPathToURL(list);
                return JsonConvert.SerializeObject(list);
            })
                .ContinueWith(t => SendResponseToBrowser(taskId.ToString(), t, "Произошла ошибка при загрузке вкладки с выбором сканом документов."));

            return taskId.ToString();
        }


        public void OpenFolder()
        {
            // Runs synchronously on the calling thread, with the parent form as owner.
            _controller.OpenFolder(_parentForm);
        }

        /// <summary>
        /// Используется при нажатии кнопки + для добавления нового документа 
        /// через форму выбора
        /// </summary>
        public string ShowAddDocumentDialog()
        {
            Guid taskId = Guid.NewGuid();

            Task.Run(() =>
            {
                // The modal form must be created and shown on the UI thread, so the task blocks on
                // Invoke until the dialog closes.
                Func<DocumentScanList> func = () => GetAddedDocuments();
                var documents = (DocumentScanList)Invoke(func);

                if (documents is null) // отмена
                {
                    // A cancelled dialog gives the page a success reply carrying null, not a fail.
                    return null;
                }

                PathToWebConverter.ConvertPathToURL(documents);
                return JsonConvert.SerializeObject(documents);
            })
                .ContinueWith(t => SendResponseToBrowser(taskId.ToString(), t, "Произошла ошибка при добавлении документа."));

            return taskId.ToString();
        }

        /// <summary>
        /// Passes the controller to the dialog as its document adder and returns the dialog's
        /// SavedDocs only when it closed with DialogResult.OK.
        /// </summary>
        private DocumentScanList GetAddedDocuments()
        {
            using (var form = new AddSimpleDocumentForm(_controller, _filteredDocType))
            {
                if (form.ShowDialog(_parentForm) == DialogResult.OK)
                {
                    return form.SavedDocs;
                }

                return null;
            }
        }

        public string ShowYesNo(string message)
        {
            Guid taskID = Guid.NewGuid();
            Task.Run(() =>
            {
                // Same as the dialog form's ShowYesNo, but the question is owned by the parent
                // form.
                Func<bool> func = () => AlertCS.YesNo(_parentForm, message);
                return (bool)Invoke(func);
            }).ContinueWith((t) => SendResponseToBrowser(taskID.ToString(), t));

            return taskID.ToString();
        }
        public void OnKeyEnter()
        {
            KeyEnterPressed?.Invoke();
        }

        public void OnKeyEscape()
        {
            KeyEscapePressed?.Invoke();
        }
        /// <summary>
        /// Clearing the events drops the references to subscribers, so they are no longer called
        /// after disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            KeyEnterPressed = null;
            KeyEscapePressed = null;

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Отправляет сообщение в браузер, мето отличается от <see cref="SendResponseToBrowser&lt;T&gt;(string, Task&lt;T&gt;, string)"/> 
        /// типом идентификатора, этот - Guid, тот - string
        /// </summary>
        private void SendResponseToBrowser<T>(Guid taskId, Task<T> requestTask, string messageTextIfError = null)
        {
            SendResponseToBrowser(taskId.ToString(), requestTask, messageTextIfError);
        }

        /// <summary>
        /// On fault it shows the given text, or the exception's message when none is given, logs it
        /// and calls fail with the id and the exception's message; otherwise it calls success with
        /// the id and the task's result.
        /// </summary>
        private void SendResponseToBrowser<T>(string taskId, Task<T> requestTask, string messageTextIfError = null)
        {
            if (requestTask.IsFaulted)
            {
                if (string.IsNullOrEmpty(messageTextIfError))
                {
                    messageTextIfError = requestTask.Exception.InnerException.Message;
                }

                ShowErrorMessage(messageTextIfError, requestTask.Exception.InnerException);
                _log.Error(messageTextIfError, requestTask.Exception.InnerException);
                InvokeScript("window.externalObj.fail", taskId, requestTask.Exception.InnerException.Message);
            }
            else
            {
                InvokeScript("window.externalObj.success", taskId, requestTask.Result);
            }
        }

        private void ShowErrorMessage(string message, Exception ex)
        {
            // The alert is marshalled to the UI thread and owned by this control.
            Invoke(new Action(() => AlertCS.Error(this, message, ex)));
        }

        void InvokeScript(string script, params object[] args)
        {
            // Replies that arrive after the control is disposed, or before its handle exists, are
            // dropped.
            if (IsDisposed || Disposing || !IsHandleCreated)
            {  // skip process if the form is disposed
                return;
            }

            if (!browser.IsHandleCreated || browser.IsDisposed)
            {
                return;
            }

            var js = JavascriptCodeHelper.GetJavascriptCode(script, args);
            // Unlike the dialog form, the code goes to the browser without Invoke, on the thread
            // that called InvokeScript.
            InvokeScriptLocal(js);
        }
        void InvokeScriptLocal(string code)
        {
            browser.InvokeScript(code);
        }
    }
}
