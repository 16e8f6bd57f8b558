/*
 * Hosts a WebView2 page that pages through procedures and lets the user tick them, keeping the
 * ticks in _reestrInfos keyed by procedure id. The map starts as a copy of the caller's selection.
 * HandleRequest loads pages and adds unseen ids as ticked, and HandleRequestAlt and SetRequestFlag
 * change ticks. All three run on pool threads under one lock. Each script call returns a task id
 * at once and answers later through a script callback, and GetSelectedItems hands out the map once
 * Cancel has run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using App.Contracts;
using App.Grid;
using App.Mail.Tracking;
using App.Resources;
using Bankruptcy.Core;
using log4net;

namespace App.Views2
{
	/// <summary>
	/// ComVisible lets the Load handler pass this instance to the web view as its scripting object.
	/// </summary>
	[ComVisible(true)]
	public class SelectionDialog : Form, IRequestHandler
	{
		UCWebView2Container _webView2Container;
		readonly ProcedureService _reestrHelper;
        Dictionary<Guid, bool> _reestrInfos = new Dictionary<Guid, bool>();
		Dictionary<Guid, bool> _selectedReestrs;
		/// <summary>
		/// Serializes access to _reestrInfos across the pool tasks started by the script calls.
		/// </summary>
		object _lockObject = new object();
        Guid? _otherManagerId;
		IContainer _components;
		const bool IS_RSMP = true;
		ILog _logger = LogManager.GetLogger(typeof(SelectionDialog));

        /// <summary>
        /// Entries are copied into this dialog's own dictionary, so ticking here leaves the
        /// caller's map unchanged. A null selection starts the map empty.
        /// </summary>
        public SelectionDialog(ProcedureService reestrHelper, Guid? otherManagerId, 
            Dictionary<Guid, bool> selectedReestrs)
		{
			InitializeComponent();

			_reestrHelper = reestrHelper;
			_otherManagerId = otherManagerId;

			if (selectedReestrs != null)
			{
				foreach(Guid k in selectedReestrs.Keys)
				{
					_reestrInfos.Add(k, selectedReestrs[k]);
				}
			}
		}

		/// <summary>
		/// Returns null until Cancel has run; after that, the same dictionary instance this dialog
		/// edited.
		/// </summary>
		public Dictionary<Guid, bool> GetSelectedItems()
		{
			return _selectedReestrs;
		}

		void SetSelectedItems(Dictionary<Guid, bool> value)
		{
			_selectedReestrs = value;
		}

		void SelectionDialog_Load(object sender, EventArgs e)
		{
			_webView2Container.ObjectForScriptng = this;
			var htmlUri = new Uri(AppPaths.aM());
			// Navigates to the base page address with a suffix from the string table appended.
			_webView2Container.Navigate(htmlUri.ToString() + StringTable.EFc());
		}

		#region Старая методика выбора реестров

		/// <summary>
		/// Ids seen for the first time on a page are added as ticked, so entries the user never
		/// touched count as chosen. Each item's active flag is then taken from the map. Example:
		/// map {a:false} and page [a, b] gives a inactive, and b active and added as true.
		/// </summary>
		public string HandleRequest(string ObjJson)
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				lock (_lockObject)
				{
					var obj = Newtonsoft.Json.JsonConvert.DeserializeObject<PagingRequest>(ObjJson);

					var dataSrcReestrParam = ConvertToDataSrcReestrParam(obj);
					
					var reestrInfos = _reestrHelper.GetClosedPageOf(dataSrcReestrParam);
					foreach (var x in reestrInfos.GetItems())
					{
						if (!_reestrInfos.ContainsKey(x.GetProcedureId()))
						{
							_reestrInfos.Add(x.GetProcedureId(), true);
						}
						x.SetIsActive(_reestrInfos[x.GetProcedureId()]);
					}
					return Newtonsoft.Json.JsonConvert.SerializeObject(reestrInfos);
				}
			}).ContinueWith(t => {
				ExecSetResultTaskFunc(task_id, t, StringTable.EWv());
			});
			return task_id.ToString();
		}

		/// <summary>
		/// Sort names parse case-insensitively; an unknown or null name throws, which faults the
		/// task and sends the page the failure callback. Example: all four Normal raises the
		/// primary to Elevated.
		/// </summary>
		QueryParameters ConvertToDataSrcReestrParam(PagingRequest paramFunc)
		{
			var dataSrcParam = new QueryParameters();
			dataSrcParam.SetPageNumber(paramFunc.Offset);
			dataSrcParam.SetRowLimit(paramFunc.Limit);
			dataSrcParam.SetSessionId(_otherManagerId);

			dataSrcParam.SetPrimaryFilter((Priority) Enum.Parse(typeof(Priority), paramFunc.SortProcedureName, true));
			dataSrcParam.SetSecondaryFilter((Priority) Enum.Parse(typeof(Priority), paramFunc.SortProcedureStartDate, true));

			dataSrcParam.SetTertiaryFilter((Priority) Enum.Parse(typeof(Priority), paramFunc.SortAmaProcedureCloseDate, true));
			dataSrcParam.SetExtraFilter((Priority) Enum.Parse(typeof(Priority), paramFunc.SortAmaProcedureSwitchDate, true));

			if ((new[] { dataSrcParam.GetPrimaryFilter(), dataSrcParam.GetSecondaryFilter(), dataSrcParam.GetTertiaryFilter(), dataSrcParam.GetExtraFilter() }).All(x => x == Priority.Normal))
			{
				dataSrcParam.SetPrimaryFilter(Priority.Elevated);
			}
			return dataSrcParam;
		}

		/// <summary>
		/// Merges posted flags: listed ids are overwritten or added, and others stay as they were.
		/// A parse error is logged and shown here and returns false, so the page gets the success
		/// callback with false, not the failure one.
		/// </summary>
		public string HandleRequestAlt(string json)
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				lock (_lockObject)
				{
					try
					{
						var selReestrs = Newtonsoft.Json.JsonConvert.DeserializeObject<
							Dictionary<Guid, bool>>(json);
						foreach (var guid in selReestrs.Keys.ToList())
						{
							_reestrInfos[guid] = selReestrs[guid];
						}
						return true;
					}
					catch (Exception ex)
					{
						_logger.Error(StringTable.EWW(), ex);
						ExecShowSimpleErrorMsgFunc(StringTable.EWW(), ex);
						return false;
					}
				}
			}).ContinueWith(t =>
			{
				ExecSetResultTaskFunc(task_id, t);
			});
			return task_id.ToString();
		}

		/// <summary>
		/// Changes only ids already in the map; ids not yet paged in are later added as true by
		/// HandleRequest whatever isChecked was. The keys are copied to a list first so values can
		/// be written while looping.
		/// </summary>
		public string SetRequestFlag(bool isChecked)
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				lock (_lockObject)
				{
					foreach (var guid in _reestrInfos.Keys.ToList())
					{
						_reestrInfos[guid] = isChecked;
					}
					return true;
				}
			}).ContinueWith(t =>
			{
				ExecSetResultTaskFunc(task_id, t);
			});
			return task_id.ToString();
		}

		#endregion

		#region Методы для HTML

		public void Cancel()
		{
			SetSelectedItems(_reestrInfos);

			DialogResult = DialogResult.OK;
			Close();
		}

		public void Complete()
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		#endregion	

		void ExecSetResultTaskFunc<T>(Guid task_id, Task<T> t, string startMsg = null)
		{
			ExecSetResultTaskFunc<T>(task_id.ToString(), t, startMsg);
		}

		/// <summary>
		/// Works like the reporting helper in ConfigurationDialog, but also logs the fault before
		/// notifying the page.
		/// </summary>
		void ExecSetResultTaskFunc<T>(string task_id, Task<T> t, string startMsg = null)
		{
			if (t.IsFaulted)
			{
				if (string.IsNullOrEmpty(startMsg))
				{
					startMsg = t.Exception.InnerException.Message;
				}

				ExecShowSimpleErrorMsgFunc(startMsg, t.Exception.InnerException);
				_logger.Error(startMsg, t.Exception.InnerException);
				this.ExecFunc(StringTable.CIG(), task_id, t.Exception.InnerException.Message);
			}
			else
			{
				this.ExecFunc(StringTable.CIg(), task_id, t.Result);
			}
		}
		/// <summary>
		/// Invoke marshals the error box onto the UI thread, since the callers run on pool threads.
		/// </summary>
		void ExecShowSimpleErrorMsgFunc(string msg, Exception ex)
		{
			Invoke(new Action(() =>
				MessageDialogs.ShowErrorWithOwner(this, msg, ex)
			));
		}
		/// <summary>
		/// Returns silently when the form or the web view is disposed or has no handle; otherwise
		/// it runs the built script on the UI thread.
		/// </summary>
		void ExecFunc(string funcName, params object[] args)
		{
			if (IsDisposed || Disposing || !IsHandleCreated)
			{
				return;
			}

			if (!_webView2Container.IsHandleCreated || _webView2Container.IsDisposed)
			{
				return;
			}

			var cb = JavascriptCodeHelper.GetJavascriptCode(funcName, args);

			Action<string> action = detonateString;
			Invoke(action, cb);
		}
		void detonateString(string value)
		{
			_webView2Container.InvokeScript(value);
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && _components != null)
			{
				_components.Dispose();
			}
			base.Dispose(disposing);
		}
		void InitializeComponent()
		{
			_webView2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
			SuspendLayout();
			// 
			// _webView2Container
			// 
			_webView2Container.Dock = DockStyle.Fill;
			_webView2Container.IsAvailableBrowserWarnMessages = false;
			_webView2Container.IsAvailableConsoleMessages = true;
			_webView2Container.IsAvailableRuntimeErrorMessages = true;
			_webView2Container.IsBuiltInErrorPageEnabled = false;
			_webView2Container.IsWebBrowserContextMenuAvailable = false;
			_webView2Container.Location = new System.Drawing.Point(0, 0);
			_webView2Container.Margin = new Padding(0);
			_webView2Container.Name = StringTable.ByL();
			_webView2Container.ObjectForScriptingName = StringTable.Byl();
			_webView2Container.Size = new System.Drawing.Size(760, 630);
			_webView2Container.TabIndex = 0;
			_webView2Container.UserAgent = StringTable.ao();
			// 
			// SelectionDialog
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			AutoScaleMode = AutoScaleMode.Dpi;
			ClientSize = new System.Drawing.Size(760, 630);
			Controls.Add(_webView2Container);
			FormBorderStyle = FormBorderStyle.FixedSingle;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = StringTable.EFD();
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = StringTable.EFd();
			Load += SelectionDialog_Load;
			ResumeLayout(false);
		}
	}
}
