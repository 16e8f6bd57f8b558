/*
 * Hosts the certificate web page in a WebView2 container and exposes the bridge to its script
 * under the name "external". The constructor links the bridge back to this form. Load sets the
 * scripting object before navigating, so it is there when the page runs. A non-empty formPath
 * replaces the default page in the forms folder.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using OBVEVO.WebForms.Helpers;
using GARTARO.WebView2Adapter;

namespace GARTARO.Data.CS.DigitalSignature.CertificateForDocs
{
	public class FormCertificateForDocs : Form, IFormCertificateForDocs
	{
		private IContainer components = null;
		private UCWebView2Container ucWebView2Container;
		private readonly ICertificateForDocsExternal external;

		private readonly string _formPath = Path.Combine(PathHelper.FormsPath, "certificateForDocs.index.html");
		
		private FormCertificateForDocs()
		{
			InitializeComponent();
		}
		
		internal FormCertificateForDocs(ICertificateForDocsExternal external, string formPath = null)
			: this()
		{
			if (!string.IsNullOrEmpty(formPath))
			{
				_formPath = formPath;
			}
			this.external = external;
			this.external.View = this;
		}

		private void OnLoad(object sender, EventArgs e)
		{
			ucWebView2Container.ObjectForScriptng = external;
			ucWebView2Container.Navigate(_formPath);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			ucWebView2Container = new UCWebView2Container();
			SuspendLayout();
			// 
			// ucWebView2Container
			// 
			ucWebView2Container.Dock = DockStyle.Fill;
			ucWebView2Container.IsAvailableBrowserWarnMessages = false;
			ucWebView2Container.IsAvailableConsoleMessages = true;
			ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
			ucWebView2Container.IsBuiltInErrorPageEnabled = false;
			ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
			ucWebView2Container.Location = new System.Drawing.Point(0, 0);
			ucWebView2Container.Name = "ucWebView2Container";
			ucWebView2Container.ObjectForScriptingName = nameof(external);
			ucWebView2Container.Size = new System.Drawing.Size(494, 421);
			ucWebView2Container.TabIndex = 2;
			ucWebView2Container.UserAgent = "";
			// 
			// FormCertificateForDocs
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(494, 421);
			Controls.Add(ucWebView2Container);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "FormCertificateForDocs";
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "Подписание электронной подписью";
			Load += OnLoad;
			ResumeLayout(false);
		}

		/// <summary>
		/// The bridge sets this through the interface, which reaches Form.DialogResult and closes
		/// the modal dialog.
		/// </summary>
		DialogResult IFormCertificateForDocs.DialogResult
		{
			get { return this.DialogResult; }
			set { this.DialogResult = value; }
		}
	}
}
