/*
 * Hosts the restructuring plan page in a WebView2 container and exposes the form to its script.
 * The script reads the plan as JSON, edits and removes measures, asks for text confirmation, and
 * finally saves or cancels. The plan is shared state held in _content, changed through
 * RestructuringPlanService and read back by the caller through Plan. The two Start methods return
 * an id at once and disable the form while work runs. They report completion to the page through
 * the container's success and fail calls or through named script callbacks, and re-enable the form
 * on the UI thread.
 */
using GARTARO.WebView2Adapter;
using App.Calendar2;
using App.Core;
using App.Resources;
using Bankruptcy.Core;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Reports2
{
    [ComVisible(true)]
    public class RestructuringPlanForm : Form
    {
        private RestructuringPlanContent _content;
        private RestructuringPlanService _service;
        private IContainer components;
        private UCWebView2Container webView;

        /// <summary>
        /// Matches ExecuteScript's signature, so that method can be passed to BeginInvoke together
        /// with its arguments.
        /// </summary>
        private delegate void ScriptCallback(string name, params object[] args);

        public RestructuringPlanContent Plan
        {
            get { return _content; }
        }

        public RestructuringPlanForm()
        {
            InitializeComponent();
        }

        public RestructuringPlanForm(RestructuringPlanContent content, RestructuringPlanService service)
        {
            _content = content;
            _service = service;
            InitializeComponent();
        }

        public string SerializePlan()
        {
            return JsonConvert.SerializeObject(_content);
        }

        public void Cancel()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public void SavePlan(string json)
        {
            DialogResult = DialogResult.OK;
            _content = JsonConvert.DeserializeObject<RestructuringPlanContent>(json);
            // The record is written only for a plan with content. A null or empty measure list,
            // empty OtherInfo and a default confirm date skip it; a null list makes the lifted
            // comparison false. The content itself is saved either way.
            if (_content.Measures?.Count > 0 || !string.IsNullOrEmpty(_content.OtherInfo) || _content.PlanConfirmDate != default(DateTime))
            {
                _service.SaveRecord(DocumentCode.RestructuringPlan);
            }
            _service.SaveContent(_content);
            Close();
        }

        public string StartMeasureSave(string measureId)
        {
            Guid id;
            // The id from the page must parse as a Guid; otherwise the exception reaches the page
            // before the form is disabled.
            if (!Guid.TryParse(measureId, out id))
            {
                throw new ArgumentException(StringTable.InvalidMeasureIdMessage());
            }
            SetEnabled(false);
            // A missing id or a null list gives a null measure, which is passed to the editor as
            // it is.
            Measure measure = _content.Measures?.FirstOrDefault(m => m.Id.Equals(id));
            Guid requestId = Guid.NewGuid();
            Task.Run(() =>
            {
                try
                {
                    // Invoke blocks the worker until the editor dialog, owned by this form's
                    // Owner, has closed on the UI thread. The edited measure is then round-tripped
                    // through JSON into the plan, and success is reported with the request id.
                    Invoke((MethodInvoker)(() =>
                    {
                        Measure edited = RestructuringPlanService.EditMeasure(measure, Owner);
                        SaveMeasureJson(JsonConvert.SerializeObject(edited));
                        webView.InvokeExternalObjectSuccess(requestId, null);
                    }));
                }
                catch (Exception ex)
                {
                    // The page is told of the failure with the message as JSON, and the exception
                    // is then rethrown inside the task.
                    webView.InvokeExternalObjectFail(requestId, JsonConvert.SerializeObject(ex.Message));
                    throw;
                }
                finally
                {
                    // Runs whether editing succeeded or failed, so the form is re-enabled in both
                    // cases.
                    SetEnabled(true);
                }
            });
            // Returned before the work finishes, so the page can match the later success or fail
            // call to this request.
            return requestId.ToString();
        }

        public string StartValidation(string text)
        {
            SetEnabled(false);
            // The task's own Id serves as the correlation id sent back with the callback name.
            Task<bool> task = Task.Run(() => RestructuringPlanService.ConfirmText(text, Owner));
            task.ContinueWith(finished =>
            {
                // The continuation runs on a thread-pool thread; SetEnabled marshals the change back
                // to the UI thread.
                SetEnabled(true);
                if (!finished.IsFaulted)
                {
                    RunScript(StringTable.ValidationSucceededCallback(), task.Id.ToString(), JsonConvert.SerializeObject(finished.Result));
                    return;
                }
                RunScript(StringTable.ValidationFailedCallback(), task.Id.ToString(), JsonConvert.SerializeObject(finished.Exception.Message));
            });
            return task.Id.ToString();
        }

        /// <summary>
        /// Public, so script can call it directly as well. It passes the parsed measure and the
        /// current content to the service.
        /// </summary>
        public void SaveMeasureJson(string json)
        {
            Measure measure = JsonConvert.DeserializeObject<Measure>(json);
            _service.AddOrUpdateMeasure(measure, _content);
        }

        public void RemoveMeasure(string measureId)
        {
            Guid id;
            if (!Guid.TryParse(measureId, out id))
            {
                throw new ArgumentException(StringTable.InvalidMeasureIdMessage());
            }
            _service.RemoveMeasure(id, _content);
        }

        private void FitToWorkingArea()
        {
            if (Screen.PrimaryScreen == null)
            {
                return;
            }
            // Size is clamped first and position second, so any move uses the final size. For
            // example, with a working area from 0 to 1040 in height, a form at Top 200 with Height
            // 900 ends at Bottom 1100 and is moved to Top 140.
            Rectangle workingArea = Screen.PrimaryScreen.WorkingArea;
            if (this.Height > workingArea.Height)
            {
                int height = workingArea.Height;
                // MinimumSize is lowered first because Windows Forms would otherwise raise the new
                // height back to the minimum.
                if (this.MinimumSize.Height > height)
                {
                    this.MinimumSize = new Size(this.MinimumSize.Width, height);
                }
                this.Height = height;
            }
            if (this.Width > workingArea.Width)
            {
                int width = workingArea.Width;
                if (this.MinimumSize.Width > width)
                {
                    this.MinimumSize = new Size(width, this.MinimumSize.Height);
                }
                this.Width = width;
            }
            if (this.Left < workingArea.Left)
            {
                this.Left = workingArea.Left;
            }
            if (this.Top < workingArea.Top)
            {
                this.Top = workingArea.Top;
            }
            if (this.Right > workingArea.Right)
            {
                this.Left = workingArea.Right - this.Width;
            }
            if (this.Bottom > workingArea.Bottom)
            {
                this.Top = workingArea.Bottom - this.Height;
            }
        }

        private void RestructuringPlanForm_Load(object sender, EventArgs e)
        {
            webView.ObjectForScriptng = this;
            // Fitting runs after the designer size is applied and before navigation starts.
            FitToWorkingArea();
            webView.Navigate(AppPaths.CombineWithBase(StringTable.RestructuringPlanPage()));
        }

        private void SetEnabled(bool enabled)
        {
            // Calls from worker threads are posted to the UI thread and return at once, so the
            // change takes effect later.
            if (this.InvokeRequired)
            {
                this.BeginInvoke((MethodInvoker)(() => SetEnabled(enabled)));
                return;
            }
            // Disabling the form blocks input to the page while work runs.
            this.Cursor = enabled ? Cursors.Default : Cursors.WaitCursor;
            this.Enabled = enabled;
        }

        public void RunScript(string name, params object[] args)
        {
            // Posts only when called from a thread other than the UI thread and the form is not
            // disposed; a call made on the UI thread does nothing.
            if (!this.IsDisposed && this.InvokeRequired)
            {
                this.BeginInvoke(new ScriptCallback(ExecuteScript), name, args);
            }
        }

        private void ExecuteScript(string name, params object[] args)
        {
            // Each argument's text is joined by the separator and the whole list is wrapped once.
            // Arguments "7" and "true" become wrapper, 7, separator, true, wrapper, and that text
            // is then placed into the call format along with the name.
            string arguments = StringTable.ScriptArgumentWrapper() + string.Join(StringTable.ScriptArgumentSeparator(), args.Select(arg => arg.ToString())) + StringTable.ScriptArgumentWrapper();
            string script = string.Format(StringTable.ScriptCallFormat(), name, arguments);
            // The script is dropped when the container has no handle.
            if (webView.IsHandleCreated)
            {
                webView.InvokeScript(script);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a fixed, non-resizable dialog of 1274 by 776 at 96 DPI scaling, centred
        /// on its parent.
        /// </summary>
        private void InitializeComponent()
        {
            this.webView = new UCWebView2Container();
            this.SuspendLayout();
            this.webView.Dock = DockStyle.Fill;
            this.webView.IsAvailableBrowserWarnMessages = false;
            this.webView.IsAvailableConsoleMessages = true;
            this.webView.IsAvailableRuntimeErrorMessages = true;
            this.webView.IsBuiltInErrorPageEnabled = false;
            this.webView.IsWebBrowserContextMenuAvailable = false;
            this.webView.Location = new Point(0, 0);
            this.webView.Name = StringTable.PlanWebViewName();
            this.webView.ObjectForScriptingName = StringTable.ScriptingObjectName();
            this.webView.Size = new Size(1274, 776);
            this.webView.TabIndex = 0;
            this.webView.UserAgent = StringTable.WebViewUserAgent();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(1274, 776);
            this.Controls.Add(this.webView);
            this.Font = new Font(StringTable.DefaultFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.RestructuringPlanFormName();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.RestructuringPlanFormTitle();
            this.Load += new EventHandler(this.RestructuringPlanForm_Load);
            this.ResumeLayout(false);
        }
    }
}
