/*
 * Shows a fixed-size dialog that hosts a web page, whose script chooses which items are selected.
 * The page calls BeginLoadPage, BeginImport or BeginSelectAll. Each returns a request id at once,
 * runs its worker on the thread pool under syncRoot, and answers through CallScript to a success
 * or error script function with the same id. The workers change the shared selection dictionary.
 * ConfirmAndClose publishes it through GetSelectionMap, while CancelAndClose leaves that null.
 */
using GARTARO.WebView2Adapter;
using App.Contracts;
using App.Grid;
using App.Mail.Tracking;
using App.Resources;
using Bankruptcy.Core;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace App.Views2
{
	[ComVisible(true)]
	public class WebViewForm : Form, IMailer
	{
		private const bool DefaultSelected = true;

		/// <summary>
		/// Null until ConfirmAndClose, which points it at the same dictionary as selection rather
		/// than at a copy.
		/// </summary>
		private Dictionary<Guid, bool> selectionMap;

		private ProcedureService procedureService;

		private Guid? filterId;

		private IContainer components;

		private UCWebView2Container webView;

		public Dictionary<Guid, bool> GetSelectionMap()
		{
			return this.selectionMap;
		}

		private void SetSelectionMap(Dictionary<Guid, bool> value)
		{
			this.selectionMap = value;
		}

		private Dictionary<Guid, bool> selection = new Dictionary<Guid, bool>();

		private object syncRoot = new object();

		private ILog log = LogManager.GetLogger(typeof(WebViewForm));

		/// <summary>
		/// Copies the incoming entries so the caller's dictionary stays unchanged while the page
		/// edits selection. A null map starts the selection empty.
		/// </summary>
		public WebViewForm(ProcedureService service, Guid? filterId, Dictionary<Guid, bool> selectionMap)
		{
			InitializeComponent();
			this.procedureService = service;
			this.filterId = filterId;
			if (selectionMap != null)
			{
				foreach (Guid id in selectionMap.Keys)
				{
					this.selection.Add(id, selectionMap[id]);
				}
			}
		}

		/// <summary>
		/// The form becomes the page's scripting object before navigation, so the page can call the
		/// Begin methods once it has loaded.
		/// </summary>
		private void OnFormLoad(object sender, EventArgs e)
		{
			webView.ObjectForScriptng = this;
			Uri uri = new Uri(AppPaths.WebAppUrl());
			webView.Navigate(uri.ToString() + StringTable.SelectionPageRoute());
		}

		/// <summary>
		/// Returns before the page is fetched, and the script later receives the result under this
		/// id. ContinueWith runs off the UI thread, which is why CallScript and ShowError go
		/// through Invoke.
		/// </summary>
		public string BeginLoadPage(int pageNumber, int pageSize)
		{
			PageLoadWorker worker = new PageLoadWorker();
			worker.owner = this;
			worker.pageNumber = pageNumber;
			worker.pageSize = pageSize;
			worker.requestId = Guid.NewGuid();
			Task.Run<string>(worker.Run).ContinueWith(worker.OnCompleted);
			return worker.requestId.ToString();
		}

		public string BeginImport(string json)
		{
			ImportWorker worker = new ImportWorker();
			worker.owner = this;
			worker.json = json;
			worker.requestId = Guid.NewGuid();
			Task.Run<bool>(worker.Run).ContinueWith(worker.OnCompleted);
			return worker.requestId.ToString();
		}

		public string BeginSelectAll(bool selected)
		{
			SelectAllWorker worker = new SelectAllWorker();
			worker.owner = this;
			worker.selected = selected;
			worker.requestId = Guid.NewGuid();
			Task.Run<bool>(worker.Run).ContinueWith(worker.OnCompleted);
			return worker.requestId.ToString();
		}

		public void ConfirmAndClose()
		{
			SetSelectionMap(selection);
			base.DialogResult = DialogResult.OK;
			Close();
		}

		public void CancelAndClose()
		{
			base.DialogResult = DialogResult.Cancel;
			Close();
		}

		private void ReportResult<TResult>(Guid requestId, Task<TResult> task, string errorMessage = null)
		{
			ReportResult(requestId.ToString(), task, errorMessage);
		}

		/// <summary>
		/// On a fault, errorMessage falls back to the inner exception's text for the dialog and the
		/// log, but the script always receives the inner exception's own message. A worker that
		/// catches its own errors, as ImportWorker does when it returns false, reaches the success
		/// callback.
		/// </summary>
		private void ReportResult<TResult>(string requestId, Task<TResult> task, string errorMessage = null)
		{
			if (task.IsFaulted)
			{
				if (string.IsNullOrEmpty(errorMessage))
				{
					errorMessage = task.Exception.InnerException.Message;
				}
				ShowError(errorMessage, task.Exception.InnerException);
				log.Error(errorMessage, task.Exception.InnerException);
				CallScript(StringTable.ScriptErrorCallback(), requestId, task.Exception.InnerException.Message);
			}
			else
			{
				CallScript(StringTable.ScriptSuccessCallback(), requestId, task.Result);
			}
		}

		/// <summary>
		/// Invoke runs the dialog on the UI thread and blocks the calling worker until Run returns.
		/// ImportWorker calls this while it still holds syncRoot.
		/// </summary>
		private void ShowError(string message, Exception exception)
		{
			ErrorWorker worker = new ErrorWorker();
			worker.owner = this;
			worker.message = message;
			worker.exception = exception;
			Invoke(new Action(worker.Run));
		}

		/// <summary>
		/// Skips the call when the form or the web control is disposed or has no handle, because
		/// Invoke needs a live handle.
		/// </summary>
		private void CallScript(string functionName, params object[] args)
		{
			if (IsDisposed || Disposing || !IsHandleCreated)
			{
				return;
			}
			if (!webView.IsHandleCreated || webView.IsDisposed)
			{
				return;
			}
			string sScript = JavascriptCodeHelper.GetJavascriptCode(functionName, args);
			Invoke(new Action<string>(RunScript), sScript);
		}

		private void RunScript(string script)
		{
			webView.InvokeScript(script);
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
			this.webView = new UCWebView2Container();
			this.SuspendLayout();
			this.webView.Dock = DockStyle.Fill;
			this.webView.IsAvailableBrowserWarnMessages = false;
			this.webView.IsAvailableConsoleMessages = true;
			this.webView.IsAvailableRuntimeErrorMessages = true;
			this.webView.IsBuiltInErrorPageEnabled = false;
			this.webView.IsWebBrowserContextMenuAvailable = false;
			this.webView.Location = new System.Drawing.Point(0, 0);
			this.webView.Margin = new Padding(0);
			this.webView.Name = StringTable.WebViewControlName();
			this.webView.ObjectForScriptingName = StringTable.ScriptingObjectName();
			this.webView.Size = new System.Drawing.Size(760, 575);
			this.webView.TabIndex = 0;
			this.webView.UserAgent = StringTable.BrowserUserAgent();
			this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			this.AutoScaleMode = AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(760, 575);
			this.Controls.Add(this.webView);
			this.FormBorderStyle = FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = StringTable.WebViewFormName();
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = StringTable.WebViewFormTitle();
			this.Load += new EventHandler(OnFormLoad);
			this.ResumeLayout(false);
		}

		private sealed class PageLoadWorker
		{
			public WebViewForm owner;

			public int pageNumber;

			public int pageSize;

			public Guid requestId;

			internal string Run()
			{
				lock (owner.syncRoot)
				{
					// Example: with selection {A: false} and a page holding A and B, A stays
					// unselected, B is added as selected, and each item's enabled flag mirrors its
					// entry.
					PagedResult<BackupItem> page = owner.procedureService.GetOpenedPage(pageNumber, pageSize, owner.filterId);
					foreach (BackupItem item in page.GetItems())
					{
						if (!owner.selection.ContainsKey(item.Id()))
						{
							owner.selection.Add(item.Id(), DefaultSelected);
						}
						item.SetEnabled(owner.selection[item.Id()]);
					}
					return JsonConvert.SerializeObject(page);
				}
			}

			internal void OnCompleted(Task<string> task)
			{
				owner.ReportResult(requestId, task, StringTable.PageLoadErrorText());
			}
		}

		private sealed class ImportWorker
		{
			public WebViewForm owner;

			public string json;

			public Guid requestId;

			internal bool Run()
			{
				lock (owner.syncRoot)
				{
					try
					{
						Dictionary<Guid, bool> currentValues = JsonConvert.DeserializeObject<Dictionary<Guid, bool>>(json);
						// Keys in the JSON overwrite or add entries, and keys missing from it keep
						// their values. Any failure is logged and shown, and it becomes a false
						// result.
						foreach (Guid key in currentValues.Keys.ToList())
						{
							owner.selection[key] = currentValues[key];
						}
						return true;
					}
					catch (Exception ex)
					{
						owner.log.Error(StringTable.ImportErrorLogText(), ex);
						owner.ShowError(StringTable.ImportErrorText(), ex);
						return false;
					}
				}
			}

			internal void OnCompleted(Task<bool> task)
			{
				owner.ReportResult(requestId, task, null);
			}
		}

		private sealed class SelectAllWorker
		{
			public WebViewForm owner;

			public bool selected;

			public Guid requestId;

			internal bool Run()
			{
				lock (owner.syncRoot)
				{
					// Loops over a snapshot of the keys. Only ids already seen change, and ids
					// from pages not yet loaded get DefaultSelected when they first load.
					foreach (Guid key in owner.selection.Keys.ToList())
					{
						owner.selection[key] = selected;
					}
					return true;
				}
			}

			internal void OnCompleted(Task<bool> task)
			{
				owner.ReportResult(requestId, task, null);
			}
		}

		private sealed class ErrorWorker
		{
			public WebViewForm owner;

			public string message;

			public Exception exception;

			internal void Run()
			{
				MessageDialogs.ShowErrorWithOwner(owner, message, exception);
			}
		}
	}
}
