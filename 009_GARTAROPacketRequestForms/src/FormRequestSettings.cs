/*
 * Shows a fixed-size dialog that hosts a WebView2 page for packet generation settings. On Load,
 * the form registers itself as the page's script object and navigates to
 * requestSettings.index.html under the forms path. GetContent and GetContentBySearch answer the
 * page synchronously with JSON. OpenEditForm disables the form, runs the editor through the
 * controller on a background task, and returns that task's id, which is later passed to
 * window.externalObj.success or fail.
 */
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Domain.PacketRequest;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.PacketRequest.Forms
{
	[ComVisible(true)]
	public class FormRequestSettings : Form
	{
		private delegate void InvokeScriptDelegate(string script, params object[] args);

		private string _formsPath;

		private const string WEB_PATH = "requestSettings.index.html";

		private readonly IRequestSettingsController _controller;

		private UCWebView2Container ucWebView2Container;
		private IContainer components = null;

		/// <summary>
		/// Leaves the controller and forms path unset.
		/// </summary>
		private FormRequestSettings()
		{
			InitializeComponent();
		}

		public FormRequestSettings(IRequestSettingsController requestSettingsController, string formsPath)
		{
			InitializeComponent();
			_controller = requestSettingsController;
			_formsPath = formsPath;
		}

		public void CloseForm()
		{
			Close();
		}

		public string GetContent()
		{
			List<RequestSetting> request = _controller.GetContent();
			return JsonConvert.SerializeObject(request);
		}

		public string GetContentBySearch(string searchQuery)
		{
			List<RequestSetting> request = _controller.GetContentBySearch(searchQuery);
			return JsonConvert.SerializeObject(request);
		}

		public string OpenEditForm(string requestSettingJson)
		{
			AllowFormActions(enable: false);
			Task run = Task.Run(delegate
			{
				RequestSetting setting = JsonConvert.DeserializeObject<RequestSetting>(requestSettingJson);
				_controller.OpenRequestSettingForm(setting, this);
			});
			run.ContinueWith(delegate(Task t)
			{
				// The form may have been closed while the editor was open, and BeginInvoke on a
				// disposed control throws.
				if (!IsDisposed)
				{
					BeginInvoke((Action)delegate { AllowFormActions(enable: true); });
				}
				if (!t.IsFaulted)
				{
					InvokeScript("window.externalObj.success", run.Id.ToString());
				}
				else
				{
					InvokeScript("window.externalObj.fail", run.Id.ToString());
				}
			});
			// Task.Id is an integer, not a Guid, but the page uses it the same way as a callback
			// key.
			return run.Id.ToString();
		}

		public void OpenInstruction()
		{
			_controller.OpenMailOutResponseInstruction();
		}

		private void FormRequestSettings_Load(object sender, EventArgs e)
		{
			// Must happen before navigation so the page can reach this form under the name
			// "external" set in InitializeComponent.
			ucWebView2Container.ObjectForScriptng = this;
			ucWebView2Container.Navigate(Path.Combine(_formsPath, "requestSettings.index.html"));
		}

		private void AllowFormActions(bool enable)
		{
			if (this != null)
			{
				((Control)this).Cursor = ((!enable) ? Cursors.WaitCursor : Cursors.Default);
				((Control)this).Enabled = enable;
			}
		}

		public void InvokeScript(string script, params object[] args)
		{
			// Queues the call onto the UI thread with BeginInvoke when called from another thread,
			// and does nothing once the form is disposed.
			if (!IsDisposed && InvokeRequired)
			{
				BeginInvoke(new InvokeScriptDelegate(InvokeScriptLocal), script, args);
			}
		}

		private void InvokeScriptLocal(string script, params object[] args)
		{
			// Wraps each argument in single quotes; for example, script window.externalObj.fail
			// with args (7) becomes window.externalObj.fail('7');.
			string argsString = "'" + string.Join("', '", args.Select((object t) => t.ToString())) + "'";
			string preparedScriptString = $"{script}({argsString});";
			// The call is dropped if the browser control has no window handle yet.
			if (((Control)ucWebView2Container).IsHandleCreated)
			{
				ucWebView2Container.InvokeScript(preparedScriptString);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Fills the dialog with the browser container, fixes its size at 899x561 centered on the
		/// parent, hides the icon and taskbar entry, and wires the Load handler.
		/// </summary>
		private void InitializeComponent()
		{
			this.ucWebView2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
			((System.Windows.Forms.Control)this).SuspendLayout();
			((Control)ucWebView2Container).Dock = DockStyle.Fill;
			ucWebView2Container.IsAvailableBrowserWarnMessages = false;
			ucWebView2Container.IsAvailableConsoleMessages = true;
			ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
			ucWebView2Container.IsBuiltInErrorPageEnabled = false;
			ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
			((Control)ucWebView2Container).Location = new System.Drawing.Point(0, 0);
			((Control)ucWebView2Container).Name = "ucWebView2Container";
			ucWebView2Container.ObjectForScriptingName = "external";
			((Control)ucWebView2Container).Size = new System.Drawing.Size(899, 561);
			((Control)ucWebView2Container).TabIndex = 0;
			ucWebView2Container.UserAgent = "";
			this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			this.AutoScaleMode = AutoScaleMode.Dpi;
			((Control)this).ClientSize = new System.Drawing.Size(899, 561);
			((Control)this).Controls.Add(this.ucWebView2Container);
			((Control)this).Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			((Form)this).FormBorderStyle = FormBorderStyle.FixedDialog;
			((Form)this).MaximizeBox = false;
			((Form)this).MinimizeBox = false;
			((Form)this).Name = "FormRequestSettings";
			((Form)this).ShowIcon = false;
			((Form)this).ShowInTaskbar = false;
			((Form)this).StartPosition = FormStartPosition.CenterParent;
			((Control)this).Text = "Настройки пакетной генерации";
			((Form)this).Load += new System.EventHandler(FormRequestSettings_Load);
			((System.Windows.Forms.Control)this).ResumeLayout(false);
		}
	}
}
