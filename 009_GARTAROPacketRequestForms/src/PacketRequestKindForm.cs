/*
 * A fixed-size dialog that loads packetRequestKind.index.html from a given folder into a WebView2
 * container. It exposes itself to page script as "external", so the page can record the chosen
 * request kind and close the dialog.
 */
using GARTARO.WebView2Adapter;
using OBVEVO.Domain.PacketRequest;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.PacketRequest.Forms
{
    [ComVisible(true)]
    public class PacketRequestKindForm : Form
    {
        private readonly string _webFormPath;
        /// <summary>
        /// The page file name, joined with the folder passed to the constructor.
        /// </summary>
        private const string WEB_FORM_NAME = "packetRequestKind.index.html";

        private UCWebView2Container ucWebView2Container;
        public PacketRequestKind PacketRequestKind { get; set; }

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="webFormPath">Путь к месту расположения папки WebForms</param>
        public PacketRequestKindForm(string webFormPath)
        {
            InitializeComponent();
            _webFormPath = webFormPath;
        }

        private void PacketRequestKindForm_Load(object sender, EventArgs e)
        {
            // The form is registered as the script object before navigation, so the page can call
            // Save and GetContent under the name external set in InitializeComponent.
            ucWebView2Container.ObjectForScriptng = this;
            ucWebView2Container.Navigate(Path.Combine(_webFormPath, WEB_FORM_NAME));
        }

        public void Save(PacketRequestKind data)
        {
            PacketRequestKind = data;
            // When the form is shown with ShowDialog, setting DialogResult closes it; the caller
            // then reads PacketRequestKind.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Returns the enum's numeric value for the page.
        /// </summary>
        public int GetContent() => (int)PacketRequestKind;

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
            this.ucWebView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container.IsAvailableConsoleMessages = true;
            this.ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container.Name = "ucWebView2Container";
            this.ucWebView2Container.ObjectForScriptingName = "external";
            this.ucWebView2Container.Size = new System.Drawing.Size(476, 270);
            this.ucWebView2Container.TabIndex = 0;
            this.ucWebView2Container.UserAgent = "";
            // 
            // PacketRequestKindForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(476, 270);
            this.Controls.Add(this.ucWebView2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PacketRequestKindForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Выбор типа запросов";
            this.Load += new System.EventHandler(this.PacketRequestKindForm_Load);
            this.ResumeLayout(false);

        }
    }
}
