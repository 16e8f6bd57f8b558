/*
 * Hosts a local HTML page for monitoring background tasks inside a WebView2 container and exposes
 * this form to the page's script under the name "external". The page calls GetTabs, which
 * refreshes the controller's tab list on a pool thread and returns a task id at once. When that
 * task ends, BrowserCallback calls window.externalObj.success or fail with the same id and either
 * the JSON or the exception text. When the container reports a new iframe, FrameCreated pairs it
 * with the tab whose IFrameName matches and publishes that tab into the frame as a host object.
 */
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using OBVEVO.WebForms.Helpers;
using System;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Linq;
using GARTARO.BackgroundTasks.Interfaces;

namespace GARTARO.MassReport.Forms.Forms.BackgroundTasks
{
    [ComVisible(true)]
    public class FormBackgroundTasks : Form
    {

        private static readonly ILog _log = LogManager.GetLogger(typeof(FormBackgroundTasks));

        private const string FORM_FOLDER = "BackgroundTasks";
        private const string FORM_NAME_INDEX = "backgroundTasks.index.html";

        /// <summary>
        /// Relative page path built with the platform separator, passed through PathHelper.GetPath
        /// before navigating on Load.
        /// </summary>
        private readonly string WEB_PATH = System.IO.Path.Combine(FORM_FOLDER, FORM_NAME_INDEX);

        private readonly IBackgroudTasksController _controller;

        private UCWebView2Container ucWV2Container;
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Builds the designer layout; the public constructor chains here so the container exists
        /// before the controller is stored.
        /// </summary>
        private FormBackgroundTasks()
        {
            InitializeComponent();
        }

        public FormBackgroundTasks(IBackgroudTasksController backgroundProcessController) : this()
        {
            _controller = backgroundProcessController;
        }

        /// <summary>
        /// Asks each tab in the controller's current list to refresh its data; this is the list
        /// last assigned by GetTabs.
        /// </summary>
        public void UpdateTabData() => _controller.Tabs.ForEach(x => x.OnUpdateData());

        private void FormBackgroundProcess_Load(object sender, EventArgs e)
        {
            // The scripting object is set before Navigate so the page can reach these public
            // methods as soon as it loads.
            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(PathHelper.GetPath(WEB_PATH));
        }

        private void FrameCreated(FrameWorker frameWorker)
        {
            // Only frames named after a tab already in _controller.Tabs get a host object; unknown
            // names, or frames created before GetTabs has filled the list, are left as they are.
            var currentTag = _controller.Tabs.FirstOrDefault(t => t.IFrameName == frameWorker.FrameName);
            if (currentTag == null) return;
            try
            {
                // The tab gets an executor bound to this frame, plus this form and the controller,
                // before it is exposed to the frame's script under its own HostObjectName with its
                // Origins list.
                var scriptExecutor = new MassReport.Core.Controllers.BackgroundTasks.FrameScriptExecutor(frameWorker);
                currentTag.OnTabInit(scriptExecutor, this, _controller);
                frameWorker.AddHostObjectToScript(currentTag.HostObjectName, currentTag, currentTag.Origins);
            }
            catch (Exception ex)
            {
                // Failures are logged with the message only and do not propagate out of the
                // container's event.
                _log.ErrorFormat("Ошибка при добавлении хост объекта на блок iframe - '{0}'.", ex.Message);
            }
        }
        #region Вспомогательные методы

        /// <summary>
        /// Reading Result on a faulted or cancelled task would throw, so it is read only for tasks
        /// that completed successfully.
        /// </summary>
        private void BrowserCallback(Task<string> t) => BrowserCallback(t, t.Status == TaskStatus.RanToCompletion ? t.Result : string.Empty);

        /// <summary>
        /// Non-generic tasks carry no result, so success is reported with an empty string.
        /// </summary>
        private void BrowserCallback(Task t) => BrowserCallback(t, string.Empty);

        /// <summary>
        /// Reports a finished task to the page by its Id. A cancelled or faulted task goes to
        /// window.externalObj.fail, with the first inner exception's full text for a fault and an
        /// empty string for a cancel; any other task goes to window.externalObj.success with
        /// result.
        /// </summary>
        private void BrowserCallback(Task t, string result)
        {
            if (t.IsCanceled || t.IsFaulted)
            {
                var excMessage = t.IsFaulted ? t.Exception.InnerException.ToString() : string.Empty;
                var js = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString(), excMessage);
                ucWV2Container.InvokeScript(js);
                return;
            }
            var jsCodeSuccess = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), result);
            ucWV2Container.InvokeScript(jsCodeSuccess);
        }

        /// <summary>
        /// Null or an empty string gives an empty string, and a non-empty string is serialized as a
        /// JSON string literal. Any other object is serialized and then every backslash is doubled:
        /// a path C:\d serializes as C:\\d and becomes C:\\\\d.
        /// </summary>
        public string GetJson(object data)
        {
            if (data is string s) return string.IsNullOrEmpty(s) ? string.Empty : JsonConvert.SerializeObject(data);
            return data == null ? string.Empty : JsonConvert.SerializeObject(data).Replace("\\", "\\\\");
        }

        /// <summary>
        /// Выпонение асинхронной задачи внутри осовной формы по исполнению заданий для проверки 
        /// </summary>
        /// <param name="act">делегат исполняемый внутри другого потока</param>
        /// <returns>id исполняемого метода</returns>
        public string TaskRunWithCallback(Action act)
        {
            // The id is returned to the page at once; the continuation later reports the same id
            // through BrowserCallback, so the script can match the outcome to its call.
            var t = Task.Run(act);
            t.ContinueWith((t1) => BrowserCallback(t1));
            return t.Id.ToString();
        }

        /// <summary>
        /// Выпонение асинхронной задачи внутри осовной формы по исполнению заданий для проверки 
        /// </summary>
        /// <param name="dataFunc">делегат исполняемый внутри другого потока</param>
        /// <returns>id исполняемого метода</returns>
        public string TaskRunWithCallback(Func<string> dataFunc)
        {
            // Same flow as the Action overload, except the delegate's string is passed to the page
            // on success.
            var t = Task.Run(dataFunc);
            t.ContinueWith((t1) => BrowserCallback(t1));
            return t.Id.ToString();
        }

        #endregion
        #region Методы вызова делегатов внутри js

        public string GetTabs()
        {
            // Replaces the controller's list before serializing it, so later FrameCreated and
            // UpdateTabData calls work on these tabs.
            return TaskRunWithCallback(() => {
                _controller.Tabs = _controller.GetTabs();
                return GetJson(_controller.Tabs);
            });
        }

        #endregion

        #region Действия на основной форме
        /// <summary>
        /// Закрытие формы
        /// </summary>
        public void CloseForm()
        {
            Close();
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

        /// <summary>
        /// FrameCreated is wired here, so iframe handling is active from construction, before Load
        /// sets the scripting object.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWV2Container = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsBuiltInErrorPageEnabled = false;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.ObjectForScriptingName = "external";
            this.ucWV2Container.Size = new System.Drawing.Size(1008, 476);
            this.ucWV2Container.TabIndex = 2;
            this.ucWV2Container.UserAgent = "";
            this.ucWV2Container.FrameCreated += new Action<FrameWorker>(this.FrameCreated);
            // 
            // FormBackgroundTasks
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1008, 476);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1024, 515);
            this.Name = "FormBackgroundTasks";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Мониторинг фоновых задач";
            this.Load += new System.EventHandler(this.FormBackgroundProcess_Load);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
