using GARTARO.WebView2Adapter;
using System;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace qualavik.obledor.Core.Forms
{
    /// <summary>
    /// Base dialog of the module: a WebView2 container filling the form that shows the local page
    /// and hands it the bridge object as "external".
    /// </summary>
    public class WebView2Form : Form, IWebForm
    {
        private readonly UCWebView2Container _webView;
        private readonly IWebExternal _external;
        private readonly string _webFormPath;

        /// <summary>
        /// Parameterless constructor for the designer only; it has no page.
        /// </summary>
        protected WebView2Form()
        {
        }

        protected WebView2Form(IWebExternal external, string webFormPath)
        {
            _external = external;
            _webFormPath = webFormPath;
            _external.View = this;
            _webView = new UCWebView2Container { Dock = DockStyle.Fill, ObjectForScriptingName = "external" };
            Controls.Add(_webView);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (_webView == null)
                return;
            // the page may call the bridge as soon as it loads, so it is attached before navigation
            _webView.ObjectForScriptng = _external;
            _webView.Navigate(new Uri(_webFormPath).AbsoluteUri);
        }

        public Task PrintPdfAsync(string path)
        {
            return _webView.PrintToPdfAsync(path);
        }
    }
}
