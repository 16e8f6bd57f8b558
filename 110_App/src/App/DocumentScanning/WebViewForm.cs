/*
 * Hosts an embedded WebView2 browser in a non-resizable dialog and exposes an IFormHost to the
 * page's scripts. The host-taking constructor registers the form as the host's owner and resolves
 * the local start page. When the browser control loads, it attaches the host and navigates to that
 * page.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using System.ComponentModel;
using AmaCore;
using App.Resources;
using Bankruptcy.Core;

namespace App.DocumentScanning
{
	/// <summary>
	/// WEB - форма
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class WebViewForm : Form
	{
		private readonly System.ComponentModel.IContainer components;

		private readonly IFormHost host;

		private readonly string startPage;

		private UCWebView2Container browser;

		/// <summary>
		/// Конструктор
		/// </summary>
		public WebViewForm(IFormHost formHost):this()
		{
			host = formHost;
			host.SetOwner(this);
            startPage = System.IO.Path.Combine(AppPaths.BaseDirectory(), StringTable.CJN());
        }
        public WebViewForm()
        {
            InitializeComponent();
            FitToScreen();
        }
        /// <summary>
        /// Метод предотвращения ухода формы за рамки экрана
        /// </summary>
        private void FitToScreen()
		{
			// Height and width are capped at the primary screen's working area. MinimumSize is
			// lowered first because WinForms raises a size below the minimum back up. Example:
			// with a working height of 700, both Height and any larger minimum height become 700.
			Rectangle q = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;
			if (Height > q.Height)
			{
				if (MinimumSize.Height > q.Height)
				{
					MinimumSize = new Size(MinimumSize.Width, q.Height);
				}
				Height = q.Height;
			}

			if (Width > q.Width)
			{
				if (MinimumSize.Width > q.Width)
				{
					MinimumSize = new Size(q.Width, MinimumSize.Height);
				}
				Width = q.Width;
			}
		}
		
		private void OnBrowserLoad(object sender, EventArgs e)
		{
			// The scripting object is attached before Navigate, so it is already in place when the
			// start page loads.
			browser.ObjectForScriptng = host;
            browser.Navigate(startPage);
        }

		[System.Diagnostics.DebuggerNonUserCode] protected override void Dispose(Boolean disposing) { if (disposing && components != null) { components.Dispose();} base.Dispose(disposing); }

		private void InitializeComponent()
		{
			browser = new UCWebView2Container();
			SuspendLayout();
			browser.Dock = DockStyle.Fill;
			browser.IsAvailableBrowserWarnMessages = false;
			browser.IsAvailableConsoleMessages = false;
			browser.IsAvailableRuntimeErrorMessages = true;
			browser.IsBuiltInErrorPageEnabled = false;
			browser.IsWebBrowserContextMenuAvailable = false;
			browser.Location = new Point(0, 0);
			browser.Name = StringTable.CJn();
			browser.ObjectForScriptingName = StringTable.Byl();
			browser.Size = new Size(620, 842);
			browser.TabIndex = 0;
			browser.UserAgent = StringTable.ao();
			browser.Load += new EventHandler(OnBrowserLoad);
			AutoScaleDimensions = new SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			ClientSize = new Size(620, 842);
			Controls.Add(browser);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = StringTable.CJO();
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			Text = StringTable.CJo();
			ResumeLayout(false);
		}
	}
}
