/*
 * Shows a WebView2 login window for an OAuth-style flow and closes itself once the final redirect
 * is seen. Before showing the form, the caller sets url_to_navigate, redirect_url_prefix and
 * try_parse_final_redirect_url_code. Form_Load sets up the browser and navigates, either directly
 * or through a local auth.html page. Two paths watch for the end of the flow: navigation source
 * changes catch redirects, and a request filter catches form posts to the redirect prefix. Both
 * paths pass the URL to the callback, and the form stops and closes when the callback returns
 * true.
 */
using log4net;
using Microsoft.Web.WebView2.Core;
using Microsoft.Win32;
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Web;
using System.Windows.Forms;
using valvinia.brilevan;
using valvinia.wbi;

namespace valvinia.rmyf
{
    public class OAuthFormWebView : System.Windows.Forms.Form
    {
        private static ILog log = LogManager.GetLogger(typeof(OAuthFormWebView));

        /// <summary>
        /// This field is static, so one user data folder is shared by every instance. When it is
        /// null or empty, the default WebView2 environment is used.
        /// </summary>
        public static String m_UserDataDir = null;

        public String url_to_navigate;
        public String redirect_url_prefix;
        /// <summary>
        /// The callback decides from a full URL whether the flow has finished. Whatever it extracts
        /// from that URL is kept by the callback, not by the form.
        /// </summary>
        public Func<String, bool> try_parse_final_redirect_url_code;

        public OAuthFormWebView(АУ ау=null)
        {
            InitializeComponent();
            webView.SourceChanged += WebView_SourceChanged;
            if (ау != null) 
                labelManager.Text = ау.Фамилия + " " + ау.Имя + " " + ау.Отчество + " (ИНН " + ау.ИНН + ")";
            SafeFixSize();
            UpdateCurrentTime();

        }

        /// <summary>
        /// Reads a "width;height" setting: "800;600" gives Width 800 and Height 600. For "800",
        /// Width is set before the missing second token throws, and the error is logged. WinForms
        /// raises values below MinimumSize (600x520) to that minimum.
        /// </summary>
        void SafeFixSize()
        {
            var config = LocalConfigurationManager.AppSettings;
            const String key = "valvinia.brilevan.auth.Form.Size";
            var value = config[key];
            if (!String.IsNullOrEmpty(value))
            {
                try
                {
                    String[] toks = value.Split(new char[] { ';' });
                    this.Width = int.Parse(toks[0]);
                    this.Height = int.Parse(toks[1]);
                } catch (Exception ex)
                {
                    log.Error("can not fix rmyf auth form size by config (bad option \"" + key + "\": \"" + value + "\")", ex);
                }
            }
        }

        /// <summary>
        /// The header name comparison is exact and case-sensitive. It returns null when no
        /// Content-Type header is present.
        /// </summary>
        static String GetContentType(CoreWebView2HttpRequestHeaders headers)
        {
            foreach( var x in headers)
            {
                if ("Content-Type" == x.Key)
                    return x.Value;
            }
            return null;
        }

        static String GetContent(CoreWebView2WebResourceRequest request)
        {
            // get the data from the stream
            using (var reader = new StreamReader(request.Content))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// Does nothing until a callback is assigned. Stopping the browser before closing prevents
        /// further navigation from firing these handlers again.
        /// </summary>
        void SafeCloseOnFinalUrl(String url)
        {
            if (null != try_parse_final_redirect_url_code)
            {
                if (try_parse_final_redirect_url_code(url))
                {
                    webView.Stop();
                    this.Close();
                }
            }
        }


        /// <summary>
        /// This handler fires only for requests matching the filter added in Form_Load.
        /// </summary>
        private void CoreWebView2_WebResourceRequested(object sender, CoreWebView2WebResourceRequestedEventArgs ev)
        {
            var request = ev.Request;

            var content_type = GetContentType(request.Headers);
            // Only this exact content type value matches. A value with a charset parameter does
            // not.
            if ("POST"==request.Method 
                && "application/x-www-form-urlencoded"==content_type)
            {
                var content = GetContent(request);
                var uri = request.Uri.ToString();

                // The form body is appended as a query string, so a posted result parses the same
                // way as a redirect. For example, "cb" with the body "code=1&state=2" becomes
                // "cb?code=1&state=2".
                SafeCloseOnFinalUrl(uri + "?" + content);
            }


        }

        /// <summary>
        /// Fires after each navigation that changes the source, which catches a plain redirect to
        /// the final URL.
        /// </summary>
        private void WebView_SourceChanged(object sender, CoreWebView2SourceChangedEventArgs ev)
        {
            var url = webView.Source.ToString();

            SafeCloseOnFinalUrl(url);
        }

        /// <summary>
        /// The method is async void, and the awaits must finish before CoreWebView2 is used further
        /// down, because it stays null until initialized.
        /// </summary>
        private async void Form_Load(object sender, EventArgs e)
        {
            log.Debug("*** Form_Load");

            if (String.IsNullOrEmpty(m_UserDataDir))
            {
                log.Debug("m_UserDataDir is null or empty");
                await webView.EnsureCoreWebView2Async();
            }
            else
            {
                log.Debug("m_UserDataDir=" + m_UserDataDir);

                String smartScreenDisableArgument = "--disable-features=msSmartScreenProtection";

                var opts = new CoreWebView2EnvironmentOptions(smartScreenDisableArgument);

                // The custom environment uses the shared user data folder and passes the extra
                // browser argument above.
                var env = await CoreWebView2Environment.CreateAsync(userDataFolder: m_UserDataDir, options: opts);
                await webView.EnsureCoreWebView2Async(env);

            }


            String phtml_path = StaticHtmlControl.Web_root_directory_path;


            String auth_path = Path.Combine(phtml_path, "auth.html");

            // When auth.html exists in the web root, it is opened from disk and gets the target
            // URL, URL-encoded, as its query string. Backslashes become slashes to form a file
            // URL.
            String url = !File.Exists(auth_path)
                ? url_to_navigate
                : "file://" + auth_path.Replace("\\", "/") + "?" + HttpUtility.UrlEncode(url_to_navigate);

            log.Debug("goto " + url);

            webView.Source = new Uri(url);

            webView.CoreWebView2.WebResourceRequested += CoreWebView2_WebResourceRequested;

            // The trailing "*" makes the filter match every URL that starts with the redirect
            // prefix, in all resource contexts.
            webView.CoreWebView2.AddWebResourceRequestedFilter(redirect_url_prefix + "*", CoreWebView2WebResourceContext.All);

        }

        private void OAuthFormWebView_FormClosed(object sender, FormClosedEventArgs e)
        {
            log.Debug("*** Form_Closed");
        }

        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            const String uri = "https://help.example/ama.php?id=44";
            System.Diagnostics.Process.Start(uri);
        }

        /// <summary>
        /// The timer ticks every 800 ms, which is under one second, so the displayed seconds never
        /// skip a value.
        /// </summary>
        private void timerToScreen_Tick(object sender, EventArgs e)
        {
            UpdateCurrentTime();
        }
        void UpdateCurrentTime()
        {
            lCurentTime.Text = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss");
        }
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            webView = new Microsoft.Web.WebView2.WinForms.WebView2();
            labelTitle1 = new Label();
            labelTitle4 = new Label();
            labelTitle2 = new Label();
            linkLabel1 = new LinkLabel();
            labelTitle3 = new Label();
            labelManager = new Label();
            lCurentTime = new Label();
            timerToScreen = new Timer(components);
            ((System.ComponentModel.ISupportInitialize)webView).BeginInit();
            this.SuspendLayout();
            // 
            // webView
            // 
            webView.AllowExternalDrop = true;
            webView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            webView.CreationProperties = null;
            webView.DefaultBackgroundColor = System.Drawing.Color.White;
            webView.Location = new System.Drawing.Point(-1, 73);
            webView.Margin = new Padding(1);
            webView.Name = "webView";
            webView.Size = new System.Drawing.Size(764, 656);
            webView.TabIndex = 0;
            webView.ZoomFactor = 1D;
            // 
            // labelTitle1
            // 
            labelTitle1.AutoSize = true;
            labelTitle1.ForeColor = System.Drawing.SystemColors.GrayText;
            labelTitle1.Location = new System.Drawing.Point(12, 9);
            labelTitle1.Name = "labelTitle1";
            labelTitle1.Size = new System.Drawing.Size(380, 13);
            labelTitle1.TabIndex = 1;
            labelTitle1.Text = "Для обмена информацией о состянии банковских счетов в системе brilevan";
            // 
            // labelTitle4
            // 
            labelTitle4.AutoSize = true;
            labelTitle4.ForeColor = System.Drawing.SystemColors.GrayText;
            labelTitle4.Location = new System.Drawing.Point(141, 27);
            labelTitle4.Name = "labelTitle4";
            labelTitle4.Size = new System.Drawing.Size(380, 13);
            labelTitle4.TabIndex = 2;
            labelTitle4.Text = "авторизационные данные для входа в brilevan Арбитражного управляющего";
            // 
            // labelTitle2
            // 
            labelTitle2.AutoSize = true;
            labelTitle2.ForeColor = System.Drawing.SystemColors.GrayText;
            labelTitle2.Location = new System.Drawing.Point(508, 9);
            labelTitle2.Name = "labelTitle2";
            labelTitle2.Size = new System.Drawing.Size(53, 13);
            labelTitle2.TabIndex = 3;
            labelTitle2.Text = "в рамках";
            // 
            // linkLabel1
            // 
            linkLabel1.AutoSize = true;
            linkLabel1.Location = new System.Drawing.Point(566, 9);
            linkLabel1.Name = "linkLabel1";
            linkLabel1.Size = new System.Drawing.Size(189, 13);
            linkLabel1.TabIndex = 4;
            linkLabel1.TabStop = true;
            linkLabel1.Text = "партнёрского проекта BRILEVAN и LORDATEC";
            linkLabel1.LinkClicked += linkLabel1_LinkClicked;
            // 
            // labelTitle3
            // 
            labelTitle3.AutoSize = true;
            labelTitle3.ForeColor = System.Drawing.SystemColors.GrayText;
            labelTitle3.Location = new System.Drawing.Point(26, 27);
            labelTitle3.Name = "labelTitle3";
            labelTitle3.Size = new System.Drawing.Size(111, 13);
            labelTitle3.TabIndex = 5;
            labelTitle3.Text = "необходимо указать";
            // 
            // labelManager
            // 
            labelManager.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            labelManager.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
            labelManager.ForeColor = System.Drawing.SystemColors.HotTrack;
            labelManager.Location = new System.Drawing.Point(12, 45);
            labelManager.Name = "labelManager";
            labelManager.Size = new System.Drawing.Size(739, 15);
            labelManager.TabIndex = 6;
            labelManager.Text = "любого";
            labelManager.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lCurentTime
            // 
            lCurentTime.AutoSize = true;
            lCurentTime.Location = new System.Drawing.Point(396, 9);
            lCurentTime.Name = "lCurentTime";
            lCurentTime.Size = new System.Drawing.Size(106, 13);
            lCurentTime.TabIndex = 7;
            lCurentTime.Text = "1010.10.10 10:12:12";
            // 
            // timerToScreen
            // 
            timerToScreen.Enabled = true;
            timerToScreen.Interval = 800;
            timerToScreen.Tick += timerToScreen_Tick;
            // 
            // OAuthFormWebView
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = System.Drawing.SystemColors.Control;
            ClientSize = new System.Drawing.Size(763, 729);
            Controls.Add(lCurentTime);
            Controls.Add(labelManager);
            Controls.Add(labelTitle3);
            Controls.Add(linkLabel1);
            Controls.Add(labelTitle2);
            Controls.Add(labelTitle4);
            Controls.Add(labelTitle1);
            Controls.Add(webView);
            MinimumSize = new System.Drawing.Size(600, 520);
            Name = "OAuthFormWebView";
            ShowIcon = false;
            SizeGripStyle = SizeGripStyle.Hide;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Авторизация на brilevan";
            FormClosed += OAuthFormWebView_FormClosed;
            Load += Form_Load;
            ((System.ComponentModel.ISupportInitialize)webView).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// The components container owns the timer, so disposing it also stops the clock updates.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal Microsoft.Web.WebView2.WinForms.WebView2 webView;
        private Label labelTitle1;
        private Label labelTitle4;
        private Label labelTitle2;
        private LinkLabel linkLabel1;
        private Label labelTitle3;
        private Label labelManager;
        private Label lCurentTime;
        private Timer timerToScreen;
    }
}
