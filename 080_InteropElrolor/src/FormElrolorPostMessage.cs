/*
 * A WinForms window that hosts a WebView2 browser and drives it through a browser controller
 * chosen when the form is created. On Load, the form wires the controller's events to browser
 * navigation, the info box and script execution. It then opens the current action's check URL, or
 * its process URL when no check URL is set. Navigation is kept within the controller's host. Pages
 * are dispatched to the controller after navigation completes on the old site, and on each address
 * change on the new site. Closing the form unhooks the wired events.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using Answers;
using App.Extensions;
using Interop.Elrolor.Controller;

namespace Interop.Elrolor
{
	[ComVisible(true)]
	public class FormElrolorPostMessage : Form
	{
		public FormElrolorPostMessage()
		{
			this.InitializeComponent();
			// Shown in place of the browser when the WebView2 runtime is missing.
			var control = new UCWebView2RuntimeNotFound();
			control.SetDefaultTextWithCustomFormName("форму подачи сообщения ЕФРСБ");
			webBrowser.RuntimeErrorUserControl = control;
		}

		/// <summary>
		/// The new site is driven by ElrolorActionProcessor and the old one by the base controller.
		/// </summary>
		private static EfrsbBrowserController CreateBrowserController()
		{
			if (ControllerEFRSB.IsNewEFRSB)
			{
				return new ElrolorActionProcessor();
			}
			return new EfrsbBrowserController();
		}

		public void AlertDebtorIsOnEFRSBInfo()
		{
			this.webBrowser.RaiseEventSafeAsync(new Action(this.ShowAlertDebtorIsOnEFRSB));
		}

		/// <summary>
		/// Отображает алерт с сообщением о появлении должника в ЕФРСБ
		/// </summary>
		private void ShowAlertDebtorIsOnEFRSB()
		{
			OBVEVO.Common.Alert.Info(this, "Должник уже есть на ЕФРСБ");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormElrolorPostMessage));
			this.infoBox = new TextBox();
			this.webBrowser = new UCWebView2Container();
			base.SuspendLayout();
			this.infoBox.Anchor = (AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Left);
			this.infoBox.Location = new Point(12, 12);
			this.infoBox.Name = "infoBox";
			this.infoBox.ReadOnly = true;
			this.infoBox.Size = new Size(1370, 20);
			this.infoBox.TabIndex = 11;
			this.webBrowser.Anchor = (AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Left | AnchorStyles.Bottom);
			this.webBrowser.IsAvailableBrowserWarnMessages = false;
			this.webBrowser.IsAvailableConsoleMessages = false;
			this.webBrowser.IsAvailableRuntimeErrorMessages = true;
			this.webBrowser.IsBuiltInErrorPageEnabled = false;
			this.webBrowser.IsWebBrowserContextMenuAvailable = false;
			this.webBrowser.Location = new Point(12, 39);
			this.webBrowser.Name = "webBrowser";
			this.webBrowser.ObjectForScriptingName = "external";
			this.webBrowser.Size = new Size(1370, 910);
			this.webBrowser.TabIndex = 12;
			this.webBrowser.UserAgent = "";
			this.webBrowser.NavigationStarting += this.WebBrowserNavigationStarting;
			this.webBrowser.NavigationCompleted += this.WebBrowserNavigationCompleted;
			this.webBrowser.NewWindowRequested += this.WebBrowserNewWindowRequested;
			this.webBrowser.SourceChanged += this.OnAddressChanged;
			base.AutoScaleDimensions = new SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.BackColor = Color.MediumSeaGreen;
			base.ClientSize = new Size(1394, 961);
			base.Controls.Add(this.webBrowser);
			base.Controls.Add(this.infoBox);
			base.Icon = ((Icon)resources.GetObject("$this.Icon"));
			base.MinimumSize = new Size(810, 720);
			base.Name = "FormElrolorPostMessage";
			base.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Заполнение полей на сайтах данными из программы LORDATEC";
			base.FormClosing += this.FormElrolorPostMessageClosing;
			base.Load += this.FormElrolorPostMessageLoad;
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		private void FormElrolorPostMessageLoad(object sender, EventArgs e)
		{
			// Exposes the form to page scripts under the name "external" set in
			// InitializeComponent.
			this.webBrowser.ObjectForScriptng = this;

			_webDriver.BrowserNavigating += webBrowser.Navigate;

			_webDriver.InfoTextChanged += SetFormTitle;
			_webDriver.ProcessScriptExecuting += EvaluateJavaScriptAsync;

			_webDriver.WebView = webBrowser;

			// Controller and its CurrentActionChain must be set before Load, as OpenFormWithAction
			// does.
			var urlToOpen = FormatCurrentActionUrl(this.Controller.CurrentActionChain.CurrentAction);
			webBrowser.Navigate(urlToOpen);
		}

		private void SetFormTitle(string text)
		{
			this.infoBox.Text = text;
		}

		private void WebBrowserNewWindowRequested(object sender, NewWindowRequestedEventArgs e)
		{
			// Allowed URLs open in the system's default handler, and Handled is always set so no
			// popup browser window is created.
			if (this.IsSuccessfullPostMessageResult(e.Url) && e.Url != "about:blank")
			{
				Process.Start(e.Url);
			}
			e.Handled = true;
		}

		private void WebBrowserNavigationStarting(object sender, NavigationStartingEventArgs e)
		{
			// Any address that fails the host check is cancelled.
			if (!this.IsSuccessfullPostMessageResult(e.Url))
			{
				e.Cancel = true;
			}
		}

		private bool IsSuccessfullPostMessageResult(string currentBrowserUrlString)
		{
			if (currentBrowserUrlString == "about:blank")
			{
				return true;
			}
			string hostName = this.Controller.HostName;
			if (!currentBrowserUrlString.StartsWith(hostName))
			{
				return false;
			}
			// Example with host H: "H", "H/page", "H?x" and "H#y" pass, but "Hx.example" fails
			// because the next character is "x".
			if (currentBrowserUrlString.Length == hostName.Length || hostName.EndsWith("/"))
			{
				return true;
			}
			char next = currentBrowserUrlString[hostName.Length];
			return next == '/' || next == '?' || next == '#';
		}


		private Task<bool> EvaluateJavaScriptAsync(string jsScript, object[] parameters)
		{
			async Task<bool> task()
			{
				var normalizedJs = jsScript.Trim();
				try
				{
					// Calls the script's "process" function with the given parameters; any
					// exception makes the task return false.
					await webBrowser.InvokeScript(normalizedJs, "process", parameters.ToArray());
					return true;
				}
				catch
				{
					return false;
				}
			}
			return task();
		}

		private void WebBrowserNavigationCompleted(object sender, NavigationCompletedEventArgs e)
		{
			if (!e.IsSuccess)
			{
				return;
			}

			// Only the old site dispatches here; the new site dispatches from SourceChanged
			// instead.
			if (!ControllerEFRSB.IsNewEFRSB)
			{
				_webDriver.DispatchActionAsync(webBrowser.Url, this.Controller);
			}
		}

		private void OnAddressChanged()
		{
			if (ControllerEFRSB.IsNewEFRSB)
			{
				_webDriver.DispatchActionAsync(webBrowser.Url, this.Controller);
			}
		}

		private string FormatCurrentActionUrl(ElrolorAction act)
		{
			string result;
			if (act != null)
			{
				if (string.IsNullOrEmpty(act.CheckUrl))
				{
					result = act.UrlForProcess;
				}
				else
				{
					result = act.CheckUrl;
				}
			}
			else
			{
				result = null;
			}
			return result;
		}

		private void FormElrolorPostMessageClosing(object sender, FormClosingEventArgs e)
		{
			// Unhooks the controller's events so it no longer calls into the closing form.
			_webDriver.BrowserNavigating -= this.webBrowser.Navigate;

			_webDriver.InfoTextChanged -= this.SetFormTitle;
			_webDriver.ProcessScriptExecuting -= this.EvaluateJavaScriptAsync;
		}

		private const string BlankPageUrl = "about:blank";

		/// <summary>
		/// Created once per form, so the old/new site choice is fixed for the form's lifetime.
		/// </summary>
		private readonly EfrsbBrowserController _webDriver = CreateBrowserController();

		public ElrolorActionController Controller;

		public bool isDataOK;

		private IContainer components;

		internal TextBox infoBox;

		private UCWebView2Container webBrowser;
	}
}
