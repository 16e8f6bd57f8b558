/*
 * Hosts a local HTML page in a WebView2 container and exposes the form itself to that page's
 * script as the "external" object, so the page drives the adding of one document. Page calls such
 * as ShowYesNo, SelectDocument and SaveAndClose return a new task id at once, run their work on a
 * thread-pool task, marshal any dialog or controller call to the UI thread through Invoke, and
 * then answer by calling window.externalObj.success or window.externalObj.fail with that same id.
 * A successful save stores the controller's result in SavedDocs and closes the form with
 * DialogResult.OK, which is what the caller reads after ShowDialog.
 */
using GARTARO.FileStore.Core.Interfaces;
using GARTARO.FileStore.Forms.Interfaces;
using GARTARO.WebView2Adapter;
using log4net;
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
    public partial class AddSimpleDocumentForm : Form, IAddDocumentExternal
    {
        private ILog _log = LogManager.GetLogger(typeof(AddSimpleDocumentForm));
        /// <summary>
        /// Absolute path of the page under the application folder; before each navigation it is
        /// turned into a file URL with new Uri(...).ToString().
        /// </summary>
        readonly string _formURL = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", "addDocument.index.html");

        /// <summary>
        /// Optional preset type handed to the page by GetDocumentType; null when the caller gives
        /// none.
        /// </summary>
        string _docType;

        /// <summary>
        /// Filled only by a successful SaveAndClose, so it stays null after Cancel or a failed
        /// save.
        /// </summary>
        public OBVEVO.Domain.DocumentScans.DocumentScanList SavedDocs { get; private set; }

        IAddDocument _docAdder;

        public AddSimpleDocumentForm(IAddDocument docAdder, string docType = null)
        {
            InitializeComponent();
            // Runs after InitializeComponent so that the designer size, a 559 by 209 client area,
            // is the one checked against the screen.
            FixWindowSizeByScreenSize();

            _docType = docType;
            _docAdder = docAdder;
        }


        /// <summary>
        /// Shrinks the form to the primary screen's working area. MinimumSize is lowered first
        /// because a Height or Width below it would be pushed back up; with a 150-pixel-high
        /// working area, for example, a larger MinimumSize.Height and then Height both become 150.
        /// Sizes that already fit are left alone.
        /// </summary>
        private void FixWindowSizeByScreenSize()
        {
            var screen = Screen.PrimaryScreen.WorkingArea;
            
            if (Height > screen.Height)
            {
                if (MinimumSize.Height > screen.Height)
                {
                    MinimumSize = new System.Drawing.Size(MinimumSize.Width, screen.Height);
                }
                Height = screen.Height;
            }

            if (Width > screen.Width)
            {
                if (MinimumSize.Width > screen.Width)
                {
                    MinimumSize = new System.Drawing.Size(screen.Width, MinimumSize.Height);
                }
                Width = screen.Width;
            }
        }

        private void SimpleSelectDocumentForm_Load(object sender, System.EventArgs e)
        {
            // In the designer no page is loaded and no script object is attached.
            if (DesignMode)
            {
                return;
            }

            LoadPage();
        }

        private void LoadPage()
        {
            var url = _formURL;
            browser.ObjectForScriptng = this;
            // LoadPage runs once per Load, so the restart handler is attached once per form
            // instance.
            browser.WebBrowserProcessRestarted += Browser_WebBrowserProcessRestarted;
            browser.Navigate(new Uri(url).ToString());
        }

        /// <summary>
        /// After the browser process restarts, the page starts anew, so the script object is set
        /// again and the page is re-navigated.
        /// </summary>
        private void Browser_WebBrowserProcessRestarted()
        {
            var url = _formURL;
            browser.ObjectForScriptng = this;
            browser.Navigate(new Uri(url).ToString());
        }

        public string GetDocumentType()
        {
            return _docType;
        }

        public string GetDocumentTypes()
        {
            // The JSON comes unchanged from the document adder.
            return _docAdder.GetDocumentTypesJson();
        }

        /// <summary>
        /// Asks a yes/no question on the UI thread with this form as owner; the page gets the bool
        /// through success, or, since no error text is passed, the exception's own message through
        /// fail.
        /// </summary>
        public string ShowYesNo(string message)
        {
            Guid taskID = Guid.NewGuid();
            Task.Run(() =>
            {
                Func<bool> func = () => AlertCS.YesNo(this, message);
                return (bool)Invoke(func);
            }).ContinueWith((t) => SendResponseToBrowser(taskID.ToString(), t));

            return taskID.ToString();
        }

        /// <summary>
        /// Метод открывает диалоговое окно с проводником
        /// Возвращает списко путей к документам, либо Null
        /// </summary>
        public string SelectDocument()
        {
            Guid taskId = Guid.NewGuid();

            Task.Run(() =>
            {
                // The file dialog must open on the UI thread, so the thread-pool task blocks on
                // Invoke until the user closes it.
                Func<string> func = () => _docAdder.SelectDocument(this);
                var path = (string)Invoke(func);
                // A null path is passed to the page as null; any other path is escaped, so a space
                // becomes %20.
                return path == null ? null : Uri.EscapeUriString(path);
            }).ContinueWith(t => SendResponseToBrowser(taskId, t, "Произошла ошибка при выборе документа."));

            return taskId.ToString();
        }

        /// <summary>
        /// Сохраняет переданный документ через контроллер и закрывает текущую форму.
        /// </summary>
        public string SaveAndClose(string documentJson)
        {
            // Bad input throws here, synchronously, so no task id is returned and no success or
            // fail callback follows.
            if (string.IsNullOrEmpty(documentJson))
            {
                throw new ArgumentNullException("Значение параметра  \"documentJson\" не должно быть null или string.Empty!");
            }

            Guid taskId = Guid.NewGuid();
            Task.Run(() =>
            {
                // Deserialization runs on the thread pool; a JSON error faults the task and ends
                // in the fail branch below.
                var document = Newtonsoft.Json.JsonConvert.DeserializeObject<DocumentScan>(documentJson);
                // The adder's AddDocument runs on the UI thread with this form as owner, and its
                // result becomes SavedDocs.
                SavedDocs = (DocumentScanList)Invoke(new Func<DocumentScan, IWin32Window, DocumentScanList>(_docAdder.AddDocument), document, this);
            })
                .ContinueWith(t =>
                {
                    if (t.IsFaulted)
                    {
                        // On failure the form stays open, shows the error and reports fail to the
                        // page with the inner exception's message.
                        ShowErrorMessage("Произошла ошибка при сохранении документа.", t.Exception.InnerException);

                        InvokeScript("window.externalObj.fail", taskId, t.Exception.InnerException.Message);
                        return;
                    }

                    // The continuation has no scheduler, so DialogResult and Close are marshalled
                    // to the UI thread through Invoke.
                    Invoke(new Action(() =>
                    {
                        DialogResult = DialogResult.OK;
                        Close();
                    }));
                });

            return taskId.ToString();
        }


        /// <summary>
        /// Called from the page; closing with Cancel leaves SavedDocs null.
        /// </summary>
        public void Cancel()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Отправляет сообщение в браузер, мето отличается от <see cref="SendResponseToBrowser&lt;T&gt;(string, Task&lt;T&gt;, string)"/> 
        /// типом идентификатора, этот - Guid, тот - string
        /// </summary>
        private void SendResponseToBrowser<T>(Guid taskId, Task<T> requestTask, string messageTextIfError = null)
        {
            SendResponseToBrowser<T>(taskId.ToString(), requestTask, messageTextIfError);
        }

        /// <summary>
        /// Routes a finished task to the page. On fault it shows the given text, or the exception's
        /// message when none is given, logs it, and calls fail with the id and the exception's
        /// message; otherwise it calls success with the id and the result. Reading Result does not
        /// block, because continuations run only after the task is done.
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

        /// <summary>
        /// Continuations run off the UI thread, so the alert is marshalled through Invoke.
        /// </summary>
        private void ShowErrorMessage(string message, Exception ex)
        {
            Invoke(new Action(() => AlertCS.Error(this, message, ex)));
        }

        void InvokeScript(string script, params object[] args)
        {
            // A task may finish after the form has closed; without a live handle Invoke would
            // throw, so the reply is dropped.
            if (IsDisposed || Disposing || !IsHandleCreated)
            {  // skip process if the form is disposed
                return;
            }

            if (!browser.IsHandleCreated || browser.IsDisposed)
            {
                return;
            }

            // The script name and its arguments go to JavascriptCodeHelper, which forms the code
            // that is run.
            var js = JavascriptCodeHelper.GetJavascriptCode(script, args);

            var invokeAct = new Action<string>(InvokeScriptLocal);
            // The browser control has to be touched on the UI thread, so the code is run through
            // Invoke.
            Invoke(invokeAct, js);
        }
        void InvokeScriptLocal(string code)
        {
            browser.InvokeScript(code);
        }

    }
}
