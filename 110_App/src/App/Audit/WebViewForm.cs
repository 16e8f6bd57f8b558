/*
 * Shows a local HTML page in a WebView2 container and runs a job behind it. After loading, the
 * form becomes the page's scripting object, so script can call its public methods.
 * RunCallbackAsync runs CloseCallback on a pool thread. SendMessage may be called from any thread
 * and marshals its script call to the UI thread. The form refuses to close until the callback has
 * finished.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using AmaCore;
using App.Resources;
using Bankruptcy.Core;

namespace App.Audit
{
    /// <summary>
    /// Описание интерфейсной формы
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class WebViewForm : Form
    {
        #region Поля

        /// <summary>
        /// Runs off the UI thread, so it should reach the form only through SendMessage or other
        /// marshalled calls.
        /// </summary>
        public Action CloseCallback;

        private readonly string pagePath = Path.Combine(AppPaths.BaseDirectory(), StringTable.cgQ());
        private bool callbackCompleted;
        private object syncRoot = new object();
        private System.ComponentModel.IContainer components;
        private UCWebView2Container UCWebView20;

        #endregion Поля


        /// <summary>
        /// Конструктор формы
        /// </summary>
        public WebViewForm()
        {
            InitializeComponent();
        }

        private void OnFormLoad(object sender, EventArgs e)
        {
            // The scripting object is set before navigating, so the page can reach the form as
            // soon as it loads.
            UCWebView20.ObjectForScriptng = this;
            UCWebView20.Navigate(pagePath);
        }

        /// <summary>
        /// Запуск задачи
        /// </summary>
        public void RunCallbackAsync()
        {
            System.Threading.Tasks.Task.Run(new Action(RunCallback));
        }

        /// <summary>
        /// Закрытие формы
        /// </summary>
        public void CloseForm()
        {
            this.Close();
        }

        /// <summary>
        /// Добавление строки на форму
        /// </summary>
        /// <param name="message">Строка </param>
        public void SendMessage(string message)
        {
            // The lock serializes callers from several threads, and the Invoke inside it blocks
            // until the UI thread has run the script.
            lock (syncRoot)
            {
                PostScript(StringTable.cgq(), message);
            }
        }
        private void PostScript(string function, params object[] args)
        {     
            if (!this.IsDisposed)
            {
                // Scripts are marshalled when needed; a call already on the UI thread runs
                // directly.
                if (this.InvokeRequired)
                    this.Invoke(new Action<string, object[]>(RunScript), new object[] { function, args });
                else
                    RunScript(function, args);
            }
        }

        private void RunScript(string function, object[] args)
        {
            ExecuteScript(function, args);
        }

        private void ExecuteScript(string function, params object[] args)
        {
            // The arguments are joined as text between quote-like markers, with backslashes and
            // quotes escaped.
            string arguments = StringTable.Kn() + string.Join(StringTable.bge(), args.Select(s => EscapeScriptArgument(s.ToString()))) + StringTable.Kn();

            string script = string.Format(StringTable.bgF(), function, arguments);
            // A script arriving before the container has a handle is dropped, not queued.
            if(UCWebView20.IsHandleCreated)
                UCWebView20.InvokeScript(script);
        }

        /// <summary>
        /// Backslashes are doubled first: it's becomes it\'s. In the reverse order the backslash
        /// added for the quote would be doubled too, giving it\\'s.
        /// </summary>
        private static string EscapeScriptArgument(string value)
        {
            return value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\"", "\\\"");
        }

        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            // Closing is refused and a warning shown until the callback has finished.
            if(callbackCompleted == false)
            {
                // The handler already runs on the UI thread, so Invoke shows the warning
                // synchronously before the close is cancelled.
                this.Invoke(new Action(ShowCloseWarning));

                e.Cancel = true;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if(disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        #region WinForm

        /// <summary>
        /// Обязательный метод для поддержки конструктора — не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            UCWebView20 = new UCWebView2Container();
            SuspendLayout();
            //
            // UCWebView20
            //
            UCWebView20.Dock = DockStyle.Fill;
            UCWebView20.IsAvailableBrowserWarnMessages = false;
            UCWebView20.IsAvailableConsoleMessages = true;
            UCWebView20.IsAvailableRuntimeErrorMessages = true;
            UCWebView20.IsBuiltInErrorPageEnabled = false;
            UCWebView20.IsWebBrowserContextMenuAvailable = false;
            UCWebView20.Location = new System.Drawing.Point(0, 0);
            UCWebView20.Name = StringTable.CJn();
            UCWebView20.ObjectForScriptingName = StringTable.Byl();
            UCWebView20.Size = new System.Drawing.Size(619, 555);
            UCWebView20.TabIndex = 2;
            UCWebView20.UserAgent = StringTable.ao();
            //
            // WebViewForm
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(619, 555);
            Controls.Add(UCWebView20);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.cgR();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.cgr();
            FormClosing += new FormClosingEventHandler(OnFormClosing);
            Load += new EventHandler(OnFormLoad);
            ResumeLayout(false);
        }

        private void RunCallback()
        {
            try
            {
                CloseCallback?.Invoke();
            }
            finally
            {
                // Set even if the callback throws, so the form can still be closed.
                callbackCompleted = true;
            }
        }

        private void ShowCloseWarning()
        {
            MessageDisplay.ShowWarning(this, StringTable.cgS());
        }

        #endregion
    }
}
