/*
 * Hosts a WebView2 page in a fixed dialog and hands this form to the page as its scripting object,
 * so the page's script calls the public methods directly. Data crosses as JSON strings: some
 * methods serialize controller models for the page, and others deserialize what the page sends.
 * Longer operations run on a task, return its id at once, and later report back through
 * window.externalObj.success or fail with that id, marshalled to the UI thread by InvokeScript.
 * Methods that use the procedure or the controller need the second constructor, because the
 * parameterless one leaves both unset.
 */
namespace GARTARO.MonitoringProcedures.KommersantMessages.Forms
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Threading.Tasks;
    using System.Windows.Forms;
    using GARTARO.MonitoringProcedures.KommersantMessages.Controllers;
    using GARTARO.MonitoringProcedures.KommersantMessages.Models;
    using GARTARO.WebView2Adapter;
    using Newtonsoft.Json;
    using OBVEVO.WebForms.Helpers;

    /// <summary>
    /// COM visibility is what allows this form to be passed to the WebView2 page as its host
    /// object.
    /// </summary>
    [ComVisible(true)]
    public class FormSubmitionKommersant : Form
    {
        private const string WEB_PATH = @"MonitoringProcedures\tabsForms\submitionKommersant.index.html";
        private ProcedureInfo _procedure;
        private IKommersantMessagesController _controller;
        private UCWebView2Container ucWebView2;
        private IContainer components = null;

        public FormSubmitionKommersant()
        {
            this.InitializeComponent();
        }

        public FormSubmitionKommersant(ProcedureInfo procedure, IKommersantMessagesController controller)
        {
            _procedure = procedure;
            _controller = controller;
            this.InitializeComponent();
        }

        public string GetContent()
        {
            var submition = _controller.GetSubmition(_procedure.ManprocId, _procedure.ProcedureTypeId);
            return JsonConvert.SerializeObject(submition);
        }

        /// <summary>
        /// Expects JSON from the page with the keys manProcId, message and isSubmited, as mapped on
        /// SubmitionInfo.
        /// </summary>
        public void SaveSubmition(string submitionJson)
        {
            var submition = JsonConvert.DeserializeObject<SubmitionInfo>(submitionJson);
            _controller.SaveSubmition(submition);
        }

        /// <summary>
        /// Puts the page's current text and the manager-sign flag into the controller's model
        /// before serializing, so edits not yet saved reach the result.
        /// </summary>
        public string GetApplicationData(string currentMessage)
        {
            ApplicationKommersantModel applicationModel = _controller.GetApplicationData(_procedure.ManprocId, _procedure.ProcedureTypeId);
            applicationModel.KommersantMessage = currentMessage;
            applicationModel.IsHasManagerSign = _controller.IsManagerHasSign(_procedure.ManprocId);
            return JsonConvert.SerializeObject(applicationModel);
        }

        /// <summary>
        /// Returns the task id at once, and the page pairs it with the later callback. The form
        /// stays disabled until the continuation runs. Example: a true result calls
        /// window.externalObj.success(id, 'True'), while a false result or an exception calls
        /// fail(id).
        /// </summary>
        public string GenerateApplication(string content, string jsonSettings)
        {
            this.DisableForm();
            var settings = JsonConvert.DeserializeObject<ApplicationGenerationSettings>(jsonSettings);
            var model = new ApplicationGenerationModel { DocumentContent = content, Procedure = _procedure };
            var task = Task.Run(() => _controller.GenerateList(new List<ApplicationGenerationModel> { model }, settings));
            task.ContinueWith(t =>
            {
                this.EnableForm();

                // IsFaulted is checked first, so Result, which would rethrow the task's exception,
                // is read only after a successful run.
                if (t.IsFaulted || !t.Result) this.InvokeScript("window.externalObj.fail", t.Id.ToString());
                else this.InvokeScript("window.externalObj.success", t.Id.ToString(), t.Result.ToString());
            });

            return task.Id.ToString();
        }

        public void CloseForm()
        {
            Close();
        }

        /// <summary>
        /// Follows the same task-id pattern as GenerateApplication and sends the dialog's result
        /// back serialized as JSON.
        /// </summary>
        public string ShowYesNo(string message)
        {
            this.DisableForm();
            var task = Task.Run(() => _controller.ShowDialog(message, this));
            task.ContinueWith(t =>
            {
                this.EnableForm();

                if (t.IsFaulted) this.InvokeScript("window.externalObj.fail", t.Id.ToString());
                else this.InvokeScript("window.externalObj.success", t.Id.ToString(), JsonConvert.SerializeObject(t.Result));
            });
            return task.Id.ToString();
        }

        public string GetMailOutMessage()
        {
            return _controller.GetMailOutDialogMessage(_procedure.ManprocId);
        }

        public void SaveMailOut()
        {
            _controller.SaveMailOut(_procedure.ManprocId);
        }

        public string RestoreMessage()
        {
            return _controller.GetDefaultMessage(_procedure);
        }

        public void SendStatisticToDatamart()
        {
            _controller.SendStatisticToDatamart(395);
        }

        public string GetDefaultPath()
        {
            return _controller.GetDefaultPath();
        }

        public void OpenFolder(string folderName)
        {
            _controller.OpenFolder(folderName, this);
        }

        /// <summary>
        /// Unlike the other task methods, this one leaves the form enabled while the dialog task
        /// runs.
        /// </summary>
        public string OpenFolderDialog(string folderName)
        {
            Task<string> task = Task.Run(() => _controller.OpenFolderDialog(folderName, this));
            task.ContinueWith(t =>
            {

                if (t.IsFaulted)
                {
                    this.InvokeScript("window.externalObj.fail", t.Id.ToString());
                }
                else
                {
                    this.InvokeScript("window.externalObj.success", t.Id.ToString(), JsonConvert.SerializeObject(t.Result));
                }
            });
            return task.Id.ToString();
        }

        /// <summary>
        /// The scripting object is set before navigation so that the page can reach it as soon as
        /// it loads.
        /// </summary>
        private void ucWebView2_Load(object sender, EventArgs e)
        {
            ucWebView2.ObjectForScriptng = this;
            var path = PathHelper.GetPath(WEB_PATH);
            ucWebView2.Navigate(path);
        }

        private delegate void InvokeScriptDelegate(string script, params object[] args);

        /// <summary>
        /// Posts to the UI thread only when the call comes from another thread and the form is not
        /// disposed, so a call made on the UI thread does nothing. The task continuations here run
        /// on the thread pool, which puts them in the posting case.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            if (!this.IsDisposed && this.InvokeRequired) this.BeginInvoke(new InvokeScriptDelegate(this.InvokeScriptLocal), new object[] { script, args });
        }

        /// <summary>
        /// Wraps the text of each argument in single quotes and joins them with commas. Example:
        /// window.externalObj.success with 7 and True becomes window.externalObj.success('7',
        /// 'True');. Nothing runs until the browser control has a window handle.
        /// </summary>
        private void InvokeScriptLocal(string script, params object[] args)
        {
            var argsJson = "'" + string.Join("', '", args.Select(t => t.ToString())) + "'";
            var scriptExec = $"{script}({argsJson});";
            if (ucWebView2.IsHandleCreated)
                ucWebView2.InvokeScript(scriptExec);
        }

        private void DisableForm()
        {
            if (this != null)
            {
                this.Cursor = Cursors.WaitCursor;
                this.Enabled = false; // блокируем только форму
            }
        }

        /// <summary>
        /// Called from task continuations, so it re-posts itself to the UI thread before it touches
        /// Cursor and Enabled.
        /// </summary>
        private void EnableForm()
        {
            if (this != null)
            {
                if (this.InvokeRequired)
                {
                    this.BeginInvoke(new MethodInvoker(EnableForm));
                    return;
                }
                this.Cursor = Cursors.Default;
                this.Enabled = true;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out one browser control that fills a fixed, non-resizable 800 by 450 dialog centred
        /// on its parent.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWebView2 = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2
            // 
            this.ucWebView2.Dock = DockStyle.Fill;
            this.ucWebView2.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2.IsAvailableConsoleMessages = true;
            this.ucWebView2.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2.Location = new Point(0, 0);
            this.ucWebView2.Name = "ucWebView2";
            this.ucWebView2.Size = new Size(800, 450);
            this.ucWebView2.TabIndex = 0;
            this.ucWebView2.UserAgent = "";
            this.ucWebView2.Load += new EventHandler(this.ucWebView2_Load);
            // 
            // FormSubmitionKommersant
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(800, 450);
            this.Controls.Add(this.ucWebView2);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSubmitionKommersant";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Объявление в Коммерсантъ";
            this.ResumeLayout(false);
        }
    }
}
