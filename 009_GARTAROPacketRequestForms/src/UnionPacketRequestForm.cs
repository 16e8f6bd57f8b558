/*
 * Hosts the packet-request web page in a fixed-size WinForms dialog built around a WebView2
 * container. Loading the form navigates to one of two HTML pages, chosen by PacketRequestKind. The
 * current IPacketRequestExternal is exposed to the page as its script object and gets this form
 * back as its View. Script calls from any thread are marshalled to the UI thread and sent as a
 * function call with single-quoted string arguments. ChangeExternal swaps in a new bridge and
 * reloads the page.
 */
using GARTARO.PacketRequest.Forms.Interfaces;
using GARTARO.WebView2Adapter;
using OBVEVO.Domain.PacketRequest;
using Newtonsoft.Json;
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.PacketRequest.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class UnionPacketRequestForm : Form, IWebForm
    {
        #region private fields

        private readonly string _webFormsPath;

        /// <summary>
        /// File names relative to _webFormsPath, joined with Path.Combine in LoadHtml.
        /// </summary>
        private const string UNION_PACKET_REQUEST_PATH = @"unionPacketRequest.index.html";
        private const string BANK_PACKET_REQUEST_PATH = @"bankPacketRequest.index.html";

        private IPacketRequestExternal _external;
        private PacketRequestKind _packetRequestKind;

        private UCWebView2Container ucWebView2Container;

        private System.ComponentModel.IContainer components = null;

        private delegate void InvokeScriptDelegate(string script, params object[] args);

        #endregion

        #region constructors

        /// <summary>
        /// Set by the bridge before ChangeExternal so that LoadHtml picks the page for the new
        /// kind.
        /// </summary>
        public PacketRequestKind PacketRequestKind
        {
            get => _packetRequestKind;
            set => _packetRequestKind = value;
        }

        /// <summary>
        /// Builds the controls and fits the window to the screen; the public constructor chains
        /// here before wiring the bridge.
        /// </summary>
        private UnionPacketRequestForm()
        {
            InitializeComponent();

            FixWindowSizeByScale();
        }

        /// <summary>
        /// Приведение размера окна в соответствии с текущим DPI экрана.
        /// </summary>
        private void FixWindowSizeByScale()
        {
            // Clamps the window to the primary screen's working area. MinimumSize is lowered first
            // because the form cannot be made smaller than its minimum. For example, with a
            // working-area height of 728 and the designer minimum of 768, the minimum height
            // becomes 728 and the height becomes 728.
            float gScaleX = 1;
            float stdScreenDpi = 96;

            using (Graphics g = this.CreateGraphics())
            {
                gScaleX = g.DpiX / stdScreenDpi;
            }

            Rectangle prmScreenWorkingArea = Screen.PrimaryScreen.WorkingArea;

            if (this.Height > prmScreenWorkingArea.Height)
            {
                if (this.MinimumSize.Height > prmScreenWorkingArea.Height)
                {
                    this.MinimumSize = new Size(
                        this.MinimumSize.Width,
                        prmScreenWorkingArea.Height);
                }
                this.Height = prmScreenWorkingArea.Height;
            }

            if (this.Width > prmScreenWorkingArea.Width)
            {
                if (this.MinimumSize.Width > prmScreenWorkingArea.Width)
                {
                    this.MinimumSize = new Size(
                        prmScreenWorkingArea.Width,
                        this.MinimumSize.Height);
                }
                this.Width = prmScreenWorkingArea.Width;
            }
        }

        public UnionPacketRequestForm(IPacketRequestExternal external,
            string webFormPath, PacketRequestKind kind = PacketRequestKind.KO)
            : this()
        {
            _external = external;
            // Gives the bridge a way back to this form for its script calls and dialogs.
            _external.View = this;
            _webFormsPath = webFormPath;
            _packetRequestKind = kind;
        }

        #endregion

        #region implementation of IWebForm

        /// <inheritdoc />
        public void InvokeScript(string script, params object[] args)
        {
            // Late callbacks from worker tasks after the form has closed are dropped instead of
            // touching a disposed control.
            if (IsDisposed) return;

            // Calls from other threads are marshalled to the UI thread. Calls made on the UI thread
            // reach the page directly.
            if (InvokeRequired)
                Invoke(new InvokeScriptDelegate(InvokeScriptLocal), new object[] { script, args });
            else
                InvokeScriptLocal(script, args);
        }

        private void InvokeScriptLocal(string script, params object[] args)
        {
            // Every argument is turned into text and quoted with JsonConvert using single quotes.
            // For example, with arguments "abc" and 5 the script becomes fn('abc', '5'); and with
            // no arguments it becomes fn('');.
            var values = args.Length == 0 ? new[] { string.Empty } : args.Select(t => t.ToString());
            var strArgs = string.Join(", ", values.Select(v => JsonConvert.ToString(v, '\'')));
            var resultScript = $"{script}({strArgs});";
            // Nothing is sent until the WebView control has a window handle.
            if (ucWebView2Container.IsHandleCreated)
                ucWebView2Container.InvokeScript(resultScript);
        }

        #endregion

        #region event handlers

        private void UnionPacketRequestForm_Load(object sender, EventArgs e)
        {
            LoadHtml();
        }

        private void UnionPacketRequestForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Disposes the form as soon as it is closed, so InvokeScript's IsDisposed check drops
            // later callbacks.
            if (!IsDisposed)
                Dispose();
        }

        #endregion

        #region private methods

        private void LoadHtml()
        {
            var path = _webFormsPath;

            // A kind other than KO or Bank leaves path as the folder itself and the title
            // unchanged.
            switch (_packetRequestKind)
            {
                case PacketRequestKind.KO:
                    {
                        Text = "Пакетная генерация запросов";
                        path = Path.Combine(path, UNION_PACKET_REQUEST_PATH);
                    }
                    break;
                case PacketRequestKind.Bank:
                    {
                        Text = "Пакетная генерация запросов в банки";
                        path = Path.Combine(path, BANK_PACKET_REQUEST_PATH);
                    }
                    break;
            }

            // The script object is set before navigation so the new page can call the current
            // bridge as soon as it loads.
            ucWebView2Container.ObjectForScriptng = _external;
            ucWebView2Container.Navigate(path);
        }

        /// <inheritdoc />
        public void ChangeExternal(IPacketRequestExternal external)
        {
            // Runs synchronously on the UI thread; a null bridge leaves the current one and its
            // page in place.
            Invoke(new Action(() =>
            {
                if (external != null)
                {
                    _external = external;
                    _external.View = this;
                    LoadHtml();
                }
            }));
        }

        public void InvokeSuccess(Guid id, object resultObj)
        {
            if (ucWebView2Container.IsHandleCreated)
                ucWebView2Container.InvokeExternalObjectSuccess(id, resultObj);
        }

        internal UCWebView2Container WebViewContainer => ucWebView2Container;

        #endregion

        #region designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Fixed dialog with a 1024x768 minimum; Load triggers LoadHtml, and FormClosed disposes
        /// the form.
        /// </summary>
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
            this.ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container.Location = new Point(0, 0);
            this.ucWebView2Container.Name = "ucWebView2Container";
            this.ucWebView2Container.Size = new Size(1584, 851);
            this.ucWebView2Container.TabIndex = 0;
            this.ucWebView2Container.UserAgent = "";
            // 
            // UnionPacketRequestForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(1584, 851);
            this.Controls.Add(this.ucWebView2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(1024, 768);
            this.Name = "DebtorSpousePacketRequestForm";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Пакетная генерация запросов";
            this.FormClosed += new FormClosedEventHandler(this.UnionPacketRequestForm_FormClosed);
            this.Load += new EventHandler(this.UnionPacketRequestForm_Load);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
