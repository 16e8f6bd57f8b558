using System.IO;
using System.Windows.Forms;
using valvinia.wbi;

namespace valvinia.rmyf
{
    /// <summary>
    /// The bank statements screen: a browser showing the module's local page phtml\index.html,
    /// whose script calls the module backend through window.external (BankExtractsForm_ObjectForScripting).
    /// </summary>
    public class BankExtractsForm : Form
    {
        internal WebBrowser webBrowser;
        internal IBackend m_backend;

        public StaticHtmlSettings Settings { get; } = new StaticHtmlSettings();

        public BankExtractsForm()
        {
            Text = "Банковские выписки";
            Width = 1100;
            Height = 700;
            StartPosition = FormStartPosition.CenterParent;
            webBrowser = new WebBrowser { Dock = DockStyle.Fill };
            Controls.Add(webBrowser);
        }

        public void UseBackend(IBackend backend)
        {
            m_backend = backend;
        }

        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);
            StaticHtmlControl.Start(webBrowser, "", new BankExtractsForm_ObjectForScripting(this));
        }
    }
}
