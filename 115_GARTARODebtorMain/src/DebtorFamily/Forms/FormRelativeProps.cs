/*
 * Hosts a web page in a WebView2 container and connects it to an IRelativePropsExternal object.
 * The constructor makes this form the object's View. Load exposes the object to page script and
 * navigates to the given path. The object then calls page functions through InvokeScript, and
 * closing the form disposes it.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Newtonsoft.Json;

namespace GARTARO.Debtor.Main.DebtorFamily.Forms
{
    [ComVisible(true)]
    public partial class FormRelativeProps : Form, GARTARO.Debtor.Seed.Interfaces.IWebForm
    {
        private readonly GARTARO.Debtor.Seed.Interfaces.IRelativePropsExternal _external;
        private readonly string _webFormPath;

        /// <summary>
        /// Runs before the public constructor's body through this(), so the designer layout
        /// (909x771) is clamped to the screen before the external object is attached.
        /// </summary>
        private FormRelativeProps()
        {
            InitializeComponent();
            FixWindowSizeByScale();
        }

        public FormRelativeProps(GARTARO.Debtor.Seed.Interfaces.IRelativePropsExternal external, string webFormPath)
            : this()
        {
            _external = external;
            _external.View = this;

            _webFormPath = webFormPath;
        }

        private void FormRelativeProps_Load(object sender, EventArgs e)
        {
            ucWebView2Container.ObjectForScriptng = _external;
            ucWebView2Container.Navigate(_webFormPath);
        }

        /// <summary>
        /// Shrinks the form to the primary screen's working area. MinimumSize is lowered first
        /// because a form cannot be sized below it. For example, with a 728-pixel-high work area,
        /// the 771-pixel height becomes 728.
        /// </summary>
        private void FixWindowSizeByScale()
        {
            System.Drawing.Rectangle resolution = Screen.PrimaryScreen.WorkingArea;

            if (this.Height > resolution.Height)
            {
                if (this.MinimumSize.Height > resolution.Height)
                {
                    this.MinimumSize = new System.Drawing.Size(this.MinimumSize.Width, resolution.Height);
                }

                this.Height = resolution.Height;
            }

            if (this.Width > resolution.Width)
            {
                if (this.MinimumSize.Width > resolution.Width)
                {
                    this.MinimumSize = new System.Drawing.Size(resolution.Width, this.MinimumSize.Height);
                }

                this.Width = resolution.Width;
            }
        }

        /// <summary>
        /// Each argument is converted with ToString and then JSON-quoted: script "f" with args
        /// ("a", 5) becomes f("a", "5");. The call is queued with BeginInvoke and runs only when
        /// the caller is on another thread and the form is not disposed. It is dropped if the
        /// container has no handle.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            if (!this.IsDisposed && this.InvokeRequired)
            {
                this.BeginInvoke(new Action(() =>
                {
                    var argTemplate = string.Join(", ", args.Select(t => JsonConvert.SerializeObject(t.ToString())));
                    var argumentString = string.Format("{0}({1});", script, argTemplate);

                    if (ucWebView2Container.IsHandleCreated)
                    {
                        ucWebView2Container.InvokeScript(argumentString);
                    }
                }));
            }
        }

        void GARTARO.Debtor.Seed.Interfaces.IWebForm.Close()
        {
            this.Close();
        }

        /// <summary>
        /// Disposes the form on close so that a form shown modally does not linger after closing.
        /// </summary>
        private void FormRelativeProps_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (!this.IsDisposed)
                this.Dispose();
        }
    }
}
