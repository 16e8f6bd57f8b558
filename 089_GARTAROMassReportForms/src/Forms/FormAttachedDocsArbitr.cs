/*
 * Dialog that lets a local HTML page, hosted in WebView2 and given this form as its "external"
 * object, edit the attachment list of one Report. Blocking steps such as file selection, the
 * yes/no prompt and the message box run on pool threads while AllowFormActions keeps the form
 * disabled. Their continuations re-enable it, and for AddAttachment and AlertYesNo they also
 * report back through InvokeScript to window.externalObj.success or fail, keyed by the task id the
 * script call returned. Removal, opening a file, statistics and closing run directly on the
 * calling thread.
 */
using GARTARO.MassReport.Interfaces;
using GARTARO.MassReport.Interfaces.AttachedDocs;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Domain.MassReport;
using OBVEVO.WebForms.Helpers;
using System;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

using Interop.Instruction;

namespace GARTARO.MassReport.Forms.Forms
{
    [ComVisible(true)]
    public class FormAttachedDocsArbitr : Form, IAttachedDocsArbitrExternal
    {
        private const string WEB_PATH = "attachedDocsArbitr.index.html";
        /// <summary>
        /// Числовой идентификатор метки для документа о добавлении приложения при отправке отчета в Арбитр.
        /// </summary>
        private const int DOCUMENT_ATTACHED_MARK_NUMBER = 413;
        private readonly IAttachedDocsArbitrController _controllerProvider;
        /// <summary>
        /// Every add and remove acts on this same Report instance, and GetContent reads its
        /// AttachmentsJson as is.
        /// </summary>
        private readonly Report _report;

        private UCWebView2Container webView2Container;
        private System.ComponentModel.IContainer components = null;

        public FormAttachedDocsArbitr(IAttachedDocsArbitrController attachedDocsArbitrController, Report report)
        {
            _controllerProvider = attachedDocsArbitrController;
            _report = report; 
            InitializeComponent();
        }

        #region События на стороне JS

        public string GetContent()
        {
            // Returns the stored JSON text unchanged, so it reflects whatever the controller last
            // left on the report.
            return _report.AttachmentsJson;
        }

        public string AddAttachment(string attachmentJson)
        {
            // The form stays disabled until the continuation's AllowFormActions(true), which is
            // posted to the UI thread first, whatever the outcome.
            AllowFormActions(false);
            var attachment = JsonConvert.DeserializeObject<Attachment>(attachmentJson);
            // OpenFileExplorer receives this form and runs off the UI thread; its result is later
            // handed to AddDocumentToAttachment.
            var task = Task.Run(() => _controllerProvider.OpenFileExplorer(this));
            task.ContinueWith(t =>
            {
                AllowFormActions(true);
                if (!t.IsFaulted)
                {
                    try
                    {
                        // A null or empty result adds nothing and sends no statistic, yet the page
                        // still gets success.
                        if(!string.IsNullOrEmpty(t.Result))
                        {
                            // The document is added before the list is updated, and mark 413 is
                            // sent only after both calls return.
                            _controllerProvider.AddDocumentToAttachment(_report, attachment, t.Result);
                            _controllerProvider.UpdateAttachmentList(_report, attachment);

                            _controllerProvider.SendStatisticToDatamart(DOCUMENT_ATTACHED_MARK_NUMBER);
                        }
                        InvokeScript("window.externalObj.success", task.Id.ToString());
                    }
                    catch (Exception e)
                    {
                        // Controller errors are reported to the page with their message and then
                        // rethrown, so the continuation task itself ends faulted.
                        InvokeScript("window.externalObj.fail", task.Id.ToString(), e.Message);
                        throw;
                    }
                }
                else
                {
                    // t.Exception is the AggregateException, so the page receives its wrapper
                    // message rather than the inner exception's.
                    InvokeScript("window.externalObj.fail", task.Id.ToString(), t.Exception.Message);
                }
            });

            return task.Id.ToString();
        }

        public void RemoveAttachment(string attachmentJson)
        {
            var attachment = JsonConvert.DeserializeObject<Attachment>(attachmentJson);
            // Runs synchronously on the caller's thread, with no busy state and no callback; a
            // controller exception goes straight back to the script call.
            _controllerProvider.RemoveDocumentFromAttachment(attachment);
            _controllerProvider.UpdateAttachmentList(_report, attachment);
        }

        public void OpenAttachmentDocument(string pathToDocument)
        {
            _controllerProvider.OpenFile(pathToDocument);
        }

        public void OkForm()
        {
            // DialogResult is set before Close so the code that showed this dialog can read OK or
            // Cancel.
            DialogResult = DialogResult.OK;
            Close();
        }

        public void CancelForm()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public string AlertYesNo(string message)
        {
            AllowFormActions(false);
            var task = Task.Run(() => _controllerProvider.AlertYesNo(message, this));
            task.ContinueWith(t =>
            {
                AllowFormActions(true);
                if (!t.IsFaulted)
                {
                    // The result is serialized here and then quoted again as a string by
                    // InvokeScriptLocal, so if the controller returns true, the script receives
                    // the string "true".
                    InvokeScript("window.externalObj.success", task.Id.ToString(), JsonConvert.SerializeObject(t.Result));
                }
                else
                {
                    InvokeScript("window.externalObj.fail", task.Id.ToString(), t.Exception.Message);
                }
            });

            return task.Id.ToString();
        }

        public string ShowMessage(string message)
        {
            AllowFormActions(false);
            var task = Task.Run(() =>
            {
                // Afterwards only the busy state is restored; no success or fail call is made, so
                // the returned id is never reported back.
                _controllerProvider.ShowMessage(message, this);
            });
            task.ContinueWith(t =>
            {
                AllowFormActions(true);
            });

            return task.Id.ToString();
        }

        public void OpenArbitrDocsAttachmentInstruction()
        {
            Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.AttachmentsWayForArbitr));
        }

        public void SendStatisticToDatamart(int statisticNumber)
        {
            // Negative numbers are ignored; zero and above are forwarded.
            if (statisticNumber < 0)
                return;

            _controllerProvider.SendStatisticToDatamart(statisticNumber);
        }
        #endregion

        #region Форма

        private void FormAttachedDocsArbitr_Load(object sender, EventArgs e)
        {
            // The scripting object is set before Navigate so the page can reach these methods as
            // soon as it loads.
            webView2Container.ObjectForScriptng = this;
            var index = PathHelper.GetPath(WEB_PATH);
            webView2Container.Navigate(index);
        }
        #endregion

        #region Приватные

        private void AllowFormActions(bool enable)
        {
            // Calls from pool-thread continuations are reposted to the UI thread with the same
            // argument. Once the form is disposed, such calls are dropped.
            if (InvokeRequired)
            {
                if (!IsDisposed)
                    BeginInvoke(new Action<bool>(AllowFormActions), enable);
                return;
            }

            var result = this;
            if (result != null)
            {
                // Disabling the whole form blocks input to the page until it is enabled again.
                result.Cursor = enable ? Cursors.Default : Cursors.WaitCursor;
                result.Enabled = enable;
            }
        }

        #endregion

        #region Реализация метода InvokeScript

        delegate void InvokeScriptDelegate(string script, params object[] args);

        /// <summary>
        /// Вызов скрипта.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            // Only calls made off the UI thread are posted, and they run asynchronously; a call on
            // the UI thread itself, or after disposal, runs nothing.
            if (!IsDisposed && InvokeRequired)
                BeginInvoke(new InvokeScriptDelegate(InvokeScriptLocal), script, args);
        }

        private void InvokeScriptLocal(string script, params object[] args)
        {
            // Each argument is turned into text and quoted as a JSON string, so
            // ("window.externalObj.fail", 7, "x") yields window.externalObj.fail("7", "x"); a null
            // argument throws from ToString.
            var formattedArgs = string.Join(", ", args.Select(t => JsonConvert.SerializeObject(t.ToString())));
            var evalString = $"{script}({formattedArgs});";
            // The script is skipped while the container has no window handle.
            if(webView2Container.IsHandleCreated)
                webView2Container.InvokeScript(evalString);

        }
        #endregion

        #region Автогенерированный код

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.webView2Container = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // webView2Container
            // 
            this.webView2Container.Dock = DockStyle.Fill;
            this.webView2Container.IsAvailableBrowserWarnMessages = false;
            this.webView2Container.IsAvailableConsoleMessages = true;
            this.webView2Container.IsAvailableRuntimeErrorMessages = true;
            this.webView2Container.IsBuiltInErrorPageEnabled = false;
            this.webView2Container.IsWebBrowserContextMenuAvailable = false;
            this.webView2Container.Location = new System.Drawing.Point(0, 0);
            this.webView2Container.Name = "webView2Container";
            this.webView2Container.ObjectForScriptingName = "external";
            this.webView2Container.Size = new System.Drawing.Size(935, 537);
            this.webView2Container.TabIndex = 0;
            this.webView2Container.UserAgent = "";
            // 
            // FormAttachedDocsArbitr
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(935, 537);
            this.Controls.Add(this.webView2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormAttachedDocsArbitr";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Добавление файлов приложений к отчету для отправки в Мой Арбитр";
            this.Load += new System.EventHandler(this.FormAttachedDocsArbitr_Load);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
