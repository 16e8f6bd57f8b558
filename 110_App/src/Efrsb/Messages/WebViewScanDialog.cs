/*
 * A modal dialog that hosts a WebView2 page, loaded from Htmls\add_document_external\index.html
 * under the application folder, and registers itself as the page's scripting object named
 * "external". Page script calls the public methods. Those that need UI or scanner work start a
 * background task and return a GUID call code at once. When the task ends, they report through the
 * page's func_call_result or func_call_error functions with that code. SaveAndClose turns the
 * page's JSON into a DocumentScan, passes it to the scan printer, keeps the returned list in
 * DocumentScans and closes with OK. Cancel closes with Cancel.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.DocumentScans;
using System;
using System.Drawing;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using App.DocumentScanning;
using App.Grid;
using log4net;
using System.IO;

namespace Efrsb.Messages
{
    /// <summary>
    /// The form is handed to the web view as its scripting object in CreateContent, and ComVisible
    /// lets page script reach its public members from there.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class WebViewScanDialog :
        Form, GARTARO.FileStore.Forms.Interfaces.IAddDocumentExternal
    {
        private string docType;
        private IScanPrinter scanPrinter;
        private readonly ILog log = LogManager.GetLogger(typeof(WebViewScanDialog));

        /// <summary>
        /// Resolved against the application base directory, so the page must ship beside the
        /// executable.
        /// </summary>
        private readonly string _filepath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Htmls", "add_document_external", "index.html");

        /// <summary>
        /// Set only by a successful SaveAndClose, so it stays null when the dialog is cancelled or
        /// the stamp fails.
        /// </summary>
        public DocumentScanList DocumentScans { get; private set; }

        private System.ComponentModel.IContainer components = null;

        private UCWebView2Container ucWebView2_container_Finded;

        /// <summary>
        /// FitToScreen must run after InitializeComponent, because the designed size is only set
        /// there.
        /// </summary>
        public WebViewScanDialog(IScanPrinter scanPrinter, string docType = null)
        {
            InitializeComponent();
            FitToScreen();
            this.docType = docType;
            this.scanPrinter = scanPrinter;
        }

        /// <summary>
        /// Уменьшить форму до размеров рабочей области экрана
        /// </summary>
        private void FitToScreen()
        {
            // MinimumSize is lowered first because WinForms will not shrink a form below it. For
            // example, with a working area 1040 pixels high, a form 1200 high with a 1100 minimum
            // ends up 1040 high with a 1040 minimum.
            var workingArea = Screen.PrimaryScreen.WorkingArea;
            if (Height > workingArea.Height)
            {
                if (MinimumSize.Height > workingArea.Height)
                {
                    MinimumSize = new Size(MinimumSize.Width, workingArea.Height);
                }
                Height = workingArea.Height;
            }
            if (Width > workingArea.Width)
            {
                if (MinimumSize.Width > workingArea.Width)
                {
                    MinimumSize = new Size(workingArea.Width, MinimumSize.Height);
                }
                Width = workingArea.Width;
            }
        }

        /// <summary>
        /// Событие отрабатывает при появлении формы на экране
        /// </summary>
        /// <param name="sender">Инициатор события</param>
        /// <param name="e">Параметры события</param>
        private void OnLoad(object sender, EventArgs e)
        {
            // The page is not loaded in the designer.
            if (!DesignMode)
            {
                CreateContent();
            }
        }

        private void CreateContent()
        {
            var url = _filepath;
            // The scripting object is set before navigation so the page can find "external" as
            // soon as it loads.
            ucWebView2_container_Finded.ObjectForScriptng = this;
            ucWebView2_container_Finded.WebBrowserProcessRestarted += ucWebView2_container_Finded_WebBrowserProcessRestarted;
            ucWebView2_container_Finded.Navigate(new Uri(url).ToString());
        }

        /// <summary>
        /// After the browser process restarts, the scripting object is attached again and the page
        /// reloaded. The event handler is not added again because the same container is kept.
        /// </summary>
        private void ucWebView2_container_Finded_WebBrowserProcessRestarted()
        {
            var url = _filepath;
            ucWebView2_container_Finded.ObjectForScriptng = this;
            ucWebView2_container_Finded.Navigate(new Uri(url).ToString());
        }

        /// <summary>
        /// Сообщить о том, в какой раздел мы добавляем полученный документ
        /// </summary>
        /// <returns></returns>
        public string GetDocumentType() => docType;

        /// <summary> Метод позволяет получить список типов документов в формате JSON строки для более удобного доступа </summary>
        public string GetDocumentTypes() => scanPrinter.Sku();

        /// <summary>
        /// Вывести сообщение с заданным текстом и с выбором ответа Да/Нет
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        public string ShowYesNo(string message)
        {
            // The page gets the code at once. The question runs on the UI thread through Invoke,
            // and the yes or no answer arrives later through func_call_result with this code.
            var code = Guid.NewGuid();

            System.Threading.Tasks.Task.Run(() => {
                return (bool)Invoke(new Func<bool>(
                    () => { return MessageDialogs.AskYesNo(this, message); }));
            }).ContinueWith(
                (task) => { this.disp_call_function(code.ToString(), task); });

            return code.ToString();
        }

        /// <summary>
        /// Показать диалоговое окно выбора файла для выгрузки
        /// </summary>
        /// <returns>Путь до выбранного файла</returns>
        public string SelectDocument()
        {
            var code = Guid.NewGuid();

            // The chosen path is escaped with Uri.EscapeUriString, a cancelled choice comes back
            // as a null result, and any failure is reported with the fixed message.
            System.Threading.Tasks.Task.Run(() => { var path = (string)Invoke(new Func<string>(() => scanPrinter.PrintScans(this))); return path == null ? null : Uri.EscapeUriString(path); })
                .ContinueWith(tsk => this.disp_call_function(code, tsk, "Ошибка при выборе документа"));

            return code.ToString();
        }

        public string SaveAndClose(string data)
        {
            // Empty data throws straight back to the calling script, before any code is issued.
            if (string.IsNullOrEmpty(data))
            {
                throw new ArgumentNullException("Данные для сохранения не заполнены");
            }

            var code = Guid.NewGuid();

            System.Threading.Tasks.Task
                .Run(() =>
                {
                    // The JSON is parsed on a pool thread, and PrintScan then runs on the UI
                    // thread with this form as owner.
                    var documentScan = JsonConvert.DeserializeObject<DocumentScan>(data);

                    DocumentScans = (DocumentScanList)Invoke(new Func<DocumentScan, IWin32Window, DocumentScanList>(scanPrinter.PrintScan), documentScan, this);
                })
                .ContinueWith(
                    task =>
                    {
                        // On failure the error is shown, func_call_error is sent and the dialog
                        // stays open. On success no result is sent, because the form closes.
                        if (task.IsFaulted)
                        {
                            ShowMessageBox("Ошибка при попытке накладывания штампа", task.Exception.InnerException);
                            AddCall("func_call_error", new object[] { code, task.Exception.InnerException.Message });
                            return;
                        }

                        // The continuation runs on a pool thread, so DialogResult and Close go
                        // through Invoke.
                        Invoke(new Action(() =>
                        {
                            DialogResult = System.Windows.Forms.DialogResult.OK;
                            Close();
                        }));
                    });

            return code.ToString();
        }

        public void Cancel()
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Lets callers pass the GUID itself, which is turned into the same string code the page
        /// received.
        /// </summary>
        private void disp_call_function<T>(Guid id_call, System.Threading.Tasks.Task<T> task, string message = null) => disp_call_function<T>(id_call.ToString(), task, message);

        /// <summary>
        /// Sends exactly one reply for the call: an error with the inner exception's message, or
        /// the task result. The caller's message, when given, replaces the inner message only in
        /// the dialog and the log.
        /// </summary>
        private void disp_call_function<T>(string id_call, System.Threading.Tasks.Task<T> task, string message = null)
        {
            if (task.IsFaulted)
            {
                if (string.IsNullOrEmpty(message))
                {
                    message = task.Exception.InnerException.Message;
                }

                // The error dialog is shown before the page is told, and Invoke blocks this thread
                // until the dialog is dismissed.
                this.ShowMessageBox(message, task.Exception.InnerException);

                log.Error(message, task.Exception.InnerException);

                AddCall("func_call_error", new object[] { id_call, task.Exception.InnerException.Message });

                return;
            }

            AddCall("func_call_result", new object[] { id_call, task.Result });
        }

        private void ShowMessageBox(string message, Exception ex)
        {
            Invoke(new Action(() =>
            {
                MessageDialogs.ShowErrorWithOwner(this, message, ex);
            }));
        }

        private void AddCall(string functionName, params object[] args)
        {
            // Replies that arrive after the form or the web view has been closed are dropped,
            // because Invoke needs a live window handle.
            if (IsDisposed || Disposing || !IsHandleCreated) return;

            if (!ucWebView2_container_Finded.IsHandleCreated || ucWebView2_container_Finded.IsDisposed) return;

            // JavascriptCodeHelper builds the script text from the function name and arguments.
            // Invoke then runs it on the UI thread, where the web view must be used.
            var script = JavascriptCodeHelper.GetJavascriptCode(functionName, args);

            Action<string> invokedAction = AddCallWPF;
            Invoke(invokedAction, script);
        }

        private void AddCallWPF(string call)
        {
            ucWebView2_container_Finded.InvokeScript(call);
        }

        /// <summary>
        /// Disposes designer components and then lets the base form release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets up a fixed, non-resizable dialog, centred on its parent, with the web view filling
        /// it. The designed 559 by 209 client size can then be cut down by FitToScreen.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWebView2_container_Finded = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2_container_Finded
            // 
            this.ucWebView2_container_Finded.Dock = DockStyle.Fill;
            this.ucWebView2_container_Finded.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2_container_Finded.IsAvailableConsoleMessages = true;
            this.ucWebView2_container_Finded.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2_container_Finded.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2_container_Finded.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2_container_Finded.Location = new Point(0, 0);
            this.ucWebView2_container_Finded.Margin = new Padding(0);
            this.ucWebView2_container_Finded.Name = "ucWebView2_container_Finded";
            this.ucWebView2_container_Finded.ObjectForScriptingName = "external";
            this.ucWebView2_container_Finded.Size = new Size(559, 209);
            this.ucWebView2_container_Finded.TabIndex = 0;
            this.ucWebView2_container_Finded.UserAgent = string.Empty;
            // 
            // WebViewScanDialog
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(559, 209);
            this.Controls.Add(this.ucWebView2_container_Finded);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form_AddDocument_External";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Добавление документа";
            this.Load += new EventHandler(this.OnLoad);
            this.ResumeLayout(false);
        }
    }
}
