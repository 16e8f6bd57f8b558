/*
 * Hosts an HTML creditor picker in a WebView2 container and acts as its script host object. Each
 * Run method starts its work on the thread pool and returns only the task id; when the task ends,
 * a continuation reports the JSON result or a failure to the page under that id. ApplySelection
 * stores the chosen creditors and the first one's manager procedure id, then closes the form with
 * OK.
 */
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using Bankruptcy.Core;
using OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using DataSync;
using DataAccess;
using App.Resources;
using AmaCore;
using System.IO;

namespace App.Shared
{
    /// <summary>
    /// ComVisible lets the container expose this form to page script as the host object.
    /// </summary>
    [ComVisible(true)]
    public class CreditorSelectForm : Form
    {
        private IContainer _components;

        private UCWebView2Container _ucWebView2Container;

        private const string _index = "CreditorSelectForEfsrb.index.html";

        public List<CreditorSelectForEfrsbInfo> SelectedCreditors { get; set; }

        public const string ProviderCode = "efrsb";

        public Guid ManagerId { get; set; }

        public Guid? ProcedureId { get; set; }

        private CreditorSelectForm()
        {
            InitializeComponent();
        }

        public CreditorSelectForm(Guid? procedureId) : this()
        {
            ProcedureId = procedureId;
        }

        private void CreditorSelectForEfrsbForm_Load(object sender, EventArgs e)
        {
            // The host object is set before Navigate so that the page can reach it once it loads.
            _ucWebView2Container.ObjectForScriptng = this;
            _ucWebView2Container.Navigate(AppPaths.CombineWithBase(Path.Combine(StringTable.BIu(), "CreditorSelectForEfsrb.index.html")));
        }

        public string RunProcedureQuery(string queryText)
        {
            return GetResponse(() =>
            {
                var request = new QueryManagerProcedure
                {
                    QueryText = queryText,
                    ManagerId = this.ProcedureId,
                };
                return Serialize(ProcedureService.QueryManagerProcedures(request, 10));
            });
        }

        public string RunClaimQuery(string queryText)
        {
            // The query text is parsed inside the task, so malformed JSON faults the task and the
            // page receives a failure for that id instead of an exception being thrown here.
            return GetResponse(() => Serialize(AmountQueries.GetCreditorClaims(Newtonsoft.Json.JsonConvert.DeserializeObject<QueryCreditorClaim>(queryText), 10)));
        }

        public string RunCreditorQuery(string queryText)
        {
            return GetResponse(() => Serialize(MessageDisplay.ConfirmYesNo(this, queryText)));
        }

        public void ApplySelection(string creditors)
        {
            SelectedCreditors = Newtonsoft.Json.JsonConvert.DeserializeObject<List<CreditorSelectForEfrsbInfo>>(creditors);

            ManagerId = SelectedCreditors.FirstOrDefault().ManagerProcedureId;

            DialogResult = DialogResult.OK;
            Close();
        }

        public void Cancel()
        {
            DialogResult = DialogResult.Cancel;
        }
        /// <summary>
        /// Turns a result into the text sent to the page. Null or an empty string gives an empty
        /// string, and anything else is JSON-serialized, so a non-empty string comes back quoted:
        /// abc becomes "abc".
        /// </summary>
        string Serialize(object obj)
        {
            if (obj is string stringObject)
            {
                if (!string.IsNullOrEmpty(stringObject))
                    return JsonConvert.SerializeObject(obj);

                return string.Empty;
            }
            if (obj != null) return JsonConvert.SerializeObject(obj);

            return string.Empty;
        }

        void CompleteTask(Task<string> task)
        {
            // Result is read only when the task neither faulted nor was cancelled, because reading
            // it on a faulted task would throw.
            CompleteTask(task, task.IsCanceled || task.IsFaulted ? string.Empty : task.Result);
        }

        void CompleteTask(Task task)
        {
            CompleteTask(task, string.Empty);
        }

        void CompleteTask(Task task, string argument)
        {
            if (task.IsCanceled || task.IsFaulted)
                _ucWebView2Container.InvokeExternalObjectFail(task.Id, argument);
            else
                _ucWebView2Container.InvokeExternalObjectSuccess(task.Id, argument);
        }

        string GetResponse(Action action)
        {
            var task = System.Threading.Tasks.Task.Run(action);
            task.ContinueWith(t => CompleteTask(t));

            return task.Id.ToString();
        }

        /// <summary>
        /// Here the continuation receives a Task&lt;string&gt;, so it binds to the overload that
        /// forwards the string result; the Action overload above reports an empty string on
        /// success.
        /// </summary>
        string GetResponse(Func<string> action)
        {
            var task = System.Threading.Tasks.Task.Run(action);
            task.ContinueWith(t => CompleteTask(t));

            return task.Id.ToString();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && _components != null)
            {
                _components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a fixed 900 by 510 dialog filled by the web container, which exposes this form to
        /// script under the name efrsb.
        /// </summary>
        private void InitializeComponent()
        {
            this._ucWebView2Container = new UCWebView2Container();
            this.SuspendLayout();
            this._ucWebView2Container.Dock = DockStyle.Fill;
            this._ucWebView2Container.Location = new System.Drawing.Point(0, 0);
            this._ucWebView2Container.Name = StringTable.bib();
            this._ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            this._ucWebView2Container.IsBuiltInErrorPageEnabled = false;
            this._ucWebView2Container.IsAvailableConsoleMessages = true;
            this._ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this._ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            this._ucWebView2Container.ObjectForScriptingName = "efrsb";
            this._ucWebView2Container.Size = new System.Drawing.Size(900, 510);
            this._ucWebView2Container.TabIndex = 0;
            this._ucWebView2Container.UserAgent = StringTable.ao();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(900, 510);
            this.Controls.Add(this._ucWebView2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.cll();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.clM();
            this.Load += new System.EventHandler(this.CreditorSelectForEfrsbForm_Load);
            this.ResumeLayout(false);
        }
    }
}
