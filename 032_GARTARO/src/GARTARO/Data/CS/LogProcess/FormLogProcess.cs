/*
 * Hosts a WebView2 page that shows log lines while an action supplied by the caller runs on a
 * background task. When the form loads it passes itself to the page's script under the name
 * "external" and opens log.index.html. RenderCallback is public for script calls and starts
 * StartProccess off the UI thread. Messages from any thread reach the page through SendMessage.
 * Until the action has finished, the form cancels every attempt to close it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Linq;
using System.IO;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.WebForms.Helpers;

namespace GARTARO.Data.CS.LogProcess
{
    [ComVisible(true)]
    public class FormLogProcess : Form
    {
        #region Поля

        /// <summary>
        /// Set by the caller before the page calls back. If it stays null, the task only marks the
        /// process as finished.
        /// </summary>
        public Action StartProccess;

        /// <summary>
        /// Written by the background task and read in FormClosing on the UI thread.
        /// </summary>
        private bool startFinished;

        private IContainer components = null;

        private UCWebView2Container ucWebView2Container;

        private readonly string htmlPath = Path.Combine(PathHelper.FormsPath, "log.index.html");

        /// <summary>
        /// Для потокобезопасной печати сообщений в лог
        /// </summary>
        private object lockObject = new object();

        #endregion

        #region Конструкторы

        public FormLogProcess()
        {
            InitializeComponent();
        }

        private void FormLogProcess_Load(object sender, EventArgs e)
        {
            // Set before Navigate so the scripting object is already in place when the page loads.
            this.ucWebView2Container.ObjectForScriptng = this;
            this.ucWebView2Container.Navigate(htmlPath);
        }

        #endregion Конструкторы

        #region Методы

        public void RenderCallback()
        {
            // Runs the action off the UI thread so the form keeps handling messages and the log
            // can update while the action works.
            System.Threading.Tasks.Task.Run(() => AcceptData());
        }

        public void CloseForm()
        {
            this.Close();
        }

        public void SendMessage(string message)
        {
            // The lock makes concurrent senders wait their turn, so messages reach the page one at
            // a time.
            lock (lockObject)
            {
                CallJSFunc("window.externalObj.writeLog", message);
            }
        }
        #endregion Методы

        #region контрол

        private void CallJSFunc(string jsFuncName, params object[] parameters)
        {
            // Only calls from a non-UI thread are passed on, through a blocking Invoke. A call
            // made on the UI thread itself returns without writing anything, and so does any call
            // after the form is disposed.
            if (this.IsDisposed || !(this.InvokeRequired))
                return;

            this.Invoke(new Action<string, object[]>(CallJSFuncAction), jsFuncName, parameters);
        }

        /// <summary>
        /// Вызов JS-функции с параметрами
        /// </summary>
        /// <param name="jsFuncName">Имя функции</param>
        private void CallJSFuncAction(string jsFuncName, params object[] parameters)
        {
            // Each parameter becomes its string and then a single-quoted JavaScript literal with
            // escaping. A message it's is sent as writeLog('it\'s');.
            string parametersString = string.Join(", ", parameters.Select(x => JsonConvert.ToString(x.ToString(), '\'')));
            string jsCommand = $"{jsFuncName}({parametersString});";
            if (!this.ucWebView2Container.IsHandleCreated)
                return;

            this.ucWebView2Container.InvokeScript(jsCommand);
        }

        /// <summary>
        /// Предотвращаем выход из формы если процесс еще не завершился
        /// </summary>
        private void FormLogProcess_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (startFinished)
            {
                return;
            }

            // This handler runs on the UI thread, so Invoke calls ShowAlert directly. Setting
            // Cancel keeps the form open while the action is still running.
            this.Invoke(new Action(ShowAlert));
            e.Cancel = true;
        }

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
            this.ucWebView2Container = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2Container
            // 
            this.ucWebView2Container.Dock = DockStyle.Fill;
            this.ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container.IsAvailableConsoleMessages = true;
            this.ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container.Location = new Point(0, 0);
            this.ucWebView2Container.Name = "ucWebView2Container";
            this.ucWebView2Container.ObjectForScriptingName = "external";
            this.ucWebView2Container.Size = new Size(619, 555);
            this.ucWebView2Container.TabIndex = 2;
            this.ucWebView2Container.UserAgent = "";
            // 
            // FormLogProcess
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(619, 555);
            this.Controls.Add(this.ucWebView2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormLogProcess";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Форма логгирования процессов";
            this.FormClosing += new FormClosingEventHandler(this.FormLogProcess_FormClosing);
            this.Load += new EventHandler(this.FormLogProcess_Load);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Выполняем процесс и отмечаем его завершение
        /// </summary>
        private void AcceptData()
        {
            // An exception from the action is written to the log instead of ending the task
            // without any trace.
            try
            {
                if (StartProccess != null)
                {
                    StartProccess();
                }
            }
            catch (Exception ex)
            {
                SendMessage(ex.Message);
            }
            finally
            {
                // Set even if StartProccess is null or throws, so the form can close.
                startFinished = true;
            }
        }

        private void ShowAlert()
        {
            Alert.Warning(this, @"Подождите завершения процесса");
        }

        #endregion
    }
}
