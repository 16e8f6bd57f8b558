/*
 * Modal dialog that hosts a WebView2 page for editing marks and gives the page a MailMarkExternal
 * object to call back into. The page file is loaded from the given directory when the form loads.
 */
using GARTARO.MailMark.Interface;
using GARTARO.MailMark.Model;
using System;
using System.Windows.Forms;

namespace GARTARO.MailMark.Forms
{
    internal partial class MailInMarkForm : Form
    {
        private const string WEB_FORM_NAME = "mailMark.index.html";

        private readonly string _webFormPath;
        private readonly MailMarkExternal _external;

        private MailInMarkForm() => InitializeComponent();

        public MailInMarkForm(string webFormPath, IMailMarkController controller, MailMarkModel[] content = null)
            : this()
        {
            _external = new MailMarkExternal(this, controller, content);
            _webFormPath = webFormPath;
        }

        private void MailInMarkForm_Load(object sender, EventArgs e)
        {
            // Assigned before Navigate so the page can reach the object as soon as its script
            // runs.
            ucWebView2Container.ObjectForScriptng = _external;
            string path = System.IO.Path.Combine(_webFormPath, WEB_FORM_NAME);
            ucWebView2Container.Navigate(path);
        }
    }
}
