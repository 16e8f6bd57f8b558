/*
 * Hosts the web page in a WebView2 container and exposes the external object to the page's
 * scripts. The public constructor links the two by setting external.View to this form. Load then
 * sets the scripting object before navigating, so the object is in place before the page loads.
 * Script calls from any thread are routed to the UI thread, and their arguments are passed as
 * quoted text.
 */
using System;
using System.Windows.Forms;

using GARTARO.PacketRequest.Forms.Interfaces;
using System.Runtime.InteropServices;
using System.Linq;
using OBVEVO.Domain;
using System.Drawing;

namespace GARTARO.PacketRequest.Forms
{
    [ComVisible(true)]
    public partial class DebtorSpousePacketRequestForm : Form, IWebForm
    {
        private readonly IPacketRequestExternal _external;
        private readonly string _webFormPath;

        private DebtorSpousePacketRequestForm()
        {
            InitializeComponent();
            FixWindowSizeByScale();
        }

        /// <summary>
        /// Shrinks the window to the primary screen's working area. MinimumSize is lowered first
        /// because a form cannot be smaller than it; with a working area 728 high, 1024x768 becomes
        /// 1024x728, then Height is set to 728.
        /// </summary>
        private void FixWindowSizeByScale()
        {
            var scale = 1F;
            float nominalScale = 96F;
            using (Graphics g = this.CreateGraphics())
            {
                scale = g.DpiX / nominalScale;
            }

            var workingArea = Screen.PrimaryScreen.WorkingArea;

            if (Height > workingArea.Height)
            {
                if (MinimumSize.Height > workingArea.Height)
                {
                    MinimumSize = new System.Drawing.Size(MinimumSize.Width, workingArea.Height);
                }

                Height = workingArea.Height;
            }

            if (Width > workingArea.Width)
            {
                if (MinimumSize.Width > workingArea.Width)
                {
                    MinimumSize = new System.Drawing.Size(workingArea.Width, MinimumSize.Height);
                }

                Width = workingArea.Width;
            }
        }

        public DebtorSpousePacketRequestForm(IPacketRequestExternal external, string webFormPath) : this()
        {
            _external = external;
            _external.View = this;
            _webFormPath = webFormPath;
        }

        void IWebForm.Close() => Close();

        private void DebtorSpousePacketRequestForm_Load(object sender, EventArgs e)
        {
            ucWebView2Container.ObjectForScriptng = _external;
            ucWebView2Container.Navigate(_webFormPath);
        }

        /// <summary>
        /// Calls made after disposal are dropped. BeginInvoke does not wait for the script to run.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            // Calls from background tasks are passed to the UI thread; calls made on the UI thread
            // reach the page directly.
            if (!IsDisposed && InvokeRequired)
                BeginInvoke(new InvokeScriptDelegate(InvokeScriptLocal), new object[] { script, args });
            else if (!IsDisposed)
                InvokeScriptLocal(script, args);
        }

        private delegate void InvokeScriptDelegate(string script, params object[] args);

        private void InvokeScriptLocal(string script, params object[] args)
        {
            // Each argument becomes a single-quoted JS string with backslashes doubled and single
            // quotes escaped, so ("7", "it's") gives fn('7', 'it\'s');. With no arguments, one
            // empty string '' is still passed.
            var argsString = $"'{string.Join("', '", args.Select(t => t.ToString().Replace("\\", "\\\\").Replace("'", "\\'")))}'";
            var scriptCall = string.Format("{0}({1});", script, argsString);

            // Before the container's handle exists, the call is dropped, not queued.
            if (ucWebView2Container.IsHandleCreated)
                ucWebView2Container.InvokeScript(scriptCall);
        }

        private void DebtorSpousePacketRequestForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (!IsDisposed)
                Dispose();
        }
    }
}
