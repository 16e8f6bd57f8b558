/*
 * Hosts the monitoring page in a WebView2 container and links it to the controller. The
 * constructor gives the page a MonitoringProceduresExternal script object, lets tabs register
 * resource handlers, and then navigates. When the page creates an iframe whose name matches a tab,
 * that tab gets a script executor and its own settings copy, and is added as a host object in that
 * frame. InvokeScript moves background-task calls onto the UI thread.
 */
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.WebView2Adapter;
using log4net;
using OBVEVO.Common.CS;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.Main
{
    public class FormMonitoringProcedures : Form, IWebForm, IWebResourceHost
    {
        private static ILog _log = LogManager.GetLogger(typeof(FormMonitoringProcedures));

        private MonitoringProceduresExternal _external;
        private IMonitoringProceduresController _controller;

        /// <summary>
        /// Handlers, the script object and resource filters are all set before Navigate, so they
        /// are in place for the first frames and requests the page produces.
        /// </summary>
        public FormMonitoringProcedures(IMonitoringProceduresController controller, string htmlPath)
        {
            _controller = controller;
            _external = new MonitoringProceduresExternal(controller, this);

            InitializeComponent();
            // Runs after InitializeComponent because it needs the designer's size and its
            // MinimumSize of 1224x768.
            FixWindowSizeByScreenArea();

            ucWebView2Container1.FrameCreated += FrameCreated;
            ucWebView2Container1.NewWindowRequested += OnNewWindowRequested;
            ucWebView2Container1.ObjectForScriptng = _external;

            NotifyWebResourceClients();
            ucWebView2Container1.Navigate(htmlPath);
        }

        /// <summary>
        /// Shrinks the form to fit the primary screen's working area. It lowers MinimumSize first,
        /// because WinForms would raise a size below the minimum back up. For example, on a
        /// 1366x728 area the height exceeds 728, so MinimumSize becomes 1224x728 and Height becomes
        /// 728, while the width is left as it is.
        /// </summary>
        private void FixWindowSizeByScreenArea()
        {
            var screenSize = Screen.PrimaryScreen.WorkingArea;
            if (Height > screenSize.Height)
            {
                if (MinimumSize.Height > screenSize.Height)
                {
                    MinimumSize = new Size(MinimumSize.Width, screenSize.Height);
                }
                Height = screenSize.Height;
            }
            if (Width > screenSize.Width)
            {
                if (MinimumSize.Width > screenSize.Width)
                {
                    MinimumSize = new Size(screenSize.Width, MinimumSize.Height);
                }
                Width = screenSize.Width;
            }
        }

        /// <summary>
        /// Frames that match no tab's IFrameName are ignored. If adding the host object fails, the
        /// error is logged and the warning is posted with BeginInvoke, so this handler returns
        /// without waiting for the dialog.
        /// </summary>
        private void FrameCreated(FrameWorker frameWorker)
        {
            var frameName = frameWorker.FrameName;
            var tab = _controller.Tabs.FirstOrDefault(t => t.IFrameName == frameName);
            if (tab != null)
            {
                var webExecutor = new FrameScriptExecutor(frameWorker);
                var settings = _controller.Settings.Clone();

                tab.OnTabInit(webExecutor, this, settings);

                try
                {
                    frameWorker.AddHostObjectToScript(tab.HostObjectName, tab, tab.Origins);
                }
                catch (Exception ex)
                {
                    _log.ErrorFormat("Мониторинг процедур - Ошибка при добавлении хост объекта на блок iframe - '{0}'.", ex.Message);
                    Action showWarning = () => { AlertCS.Warning(this, ex.Message); };
                    BeginInvoke(showWarning);
                }
            }
        }

        /// <summary>
        /// Hands this form to each tab that implements IWebResourceClient. An exception from one
        /// tab is logged, and the loop goes on to the rest.
        /// </summary>
        private void NotifyWebResourceClients()
        {
            foreach (var tab in _controller.Tabs)
            {
                var client = tab as IWebResourceClient;
                if (client == null)
                {
                    continue;
                }

                try
                {
                    client.OnWebResourceHostReady(this);
                }
                catch (Exception ex)
                {
                    _log.Error(string.Format("Мониторинг процедур - ошибка при настройке браузера для вкладки '{0}'.", tab.GetType().Name), ex);
                }
            }
        }

        /// <summary>
        /// All handlers subscribe to one shared event, so each handler is called for requests that
        /// match any registered filter, not only its own uriPattern.
        /// </summary>
        public void AddWebResourceHandler(string uriPattern, EventHandler<WebResourceRequestedEventArgs> handler)
        {
            ucWebView2Container1.AddWebResourceRequestedFilter(uriPattern);
            ucWebView2Container1.WebResourceRequested += handler;
        }

        /// <summary>
        /// Only unsubscribes the handler; the URI filter stays registered.
        /// </summary>
        public void RemoveWebResourceHandler(EventHandler<WebResourceRequestedEventArgs> handler)
        {
            ucWebView2Container1.WebResourceRequested -= handler;
        }

        /// <summary>
        /// Script is queued when called off the UI thread and run directly when called on the UI
        /// thread; a call made after disposal does nothing.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            if (!IsDisposed && InvokeRequired)
            {
                // The code is built before queuing, so args are read at call time.
                var code = JavascriptCodeHelper.GetJavascriptCode(script, args);
                Action<string> action = InvokeScriptLocal;

                BeginInvoke(action, code);
            }
            else if (!IsDisposed)
            {
                InvokeScriptLocal(JavascriptCodeHelper.GetJavascriptCode(script, args));
            }
        }

        /// <summary>
        /// The script is dropped if the container's handle does not exist yet.
        /// </summary>
        private void InvokeScriptLocal(string code)
        {
            if (ucWebView2Container1.IsHandleCreated)
                ucWebView2Container1.InvokeScript(code);
        }

        /// <summary>
        /// Only http and https URLs open in the default browser and are marked handled. For any
        /// other URL, or when Process.Start fails, Handled stays false and the container's own
        /// behaviour applies.
        /// </summary>
        private void OnNewWindowRequested(object sender, NewWindowRequestedEventArgs e)
        {
            if (e.Url != null && (e.Url.StartsWith("http://") || e.Url.StartsWith("https://")))
            {
                try
                {
                    Process.Start(e.Url);
                    e.Handled = true;
                }
                catch (Exception ex)
                {
                    _log.ErrorFormat("Мониторинг процедур - Ошибка при открытии страницы '{0}' в браузере по умолчанию.", e.Url);
                    _log.Error(ex);
                }
            }
        }

        /// <summary>
        /// Detaches from the container only while it is still undisposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!ucWebView2Container1.IsDisposed)
            {
                ucWebView2Container1.FrameCreated -= FrameCreated;
                ucWebView2Container1.NewWindowRequested -= OnNewWindowRequested;
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWebView2Container1 = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            //
            // ucWebView2Container1
            //
            this.ucWebView2Container1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2Container1.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container1.IsAvailableConsoleMessages = true;
            this.ucWebView2Container1.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container1.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container1.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container1.Name = "ucWebView2Container1";
            this.ucWebView2Container1.Size = new System.Drawing.Size(1208, 729);
            this.ucWebView2Container1.TabIndex = 0;
            this.ucWebView2Container1.UserAgent = "";
            //
            // FormMonitoringProcedures
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(1208, 729);
            this.Controls.Add(this.ucWebView2Container1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1224, 768);
            this.Name = "FormMonitoringProcedures";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Пакетная обработка";
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// The form itself, which MonitoringProceduresExternal uses for Invoke and as the owner of
        /// warning dialogs.
        /// </summary>
        public Form View
        {
            get { return this; }
        }

        private GARTARO.WebView2Adapter.UCWebView2Container ucWebView2Container1;
        private System.ComponentModel.IContainer components = null;
    }
}
