/*
 * Hosts a fixed-size WebView2 page that edits a report filter and two procedure selections, and
 * exposes its public methods to page script. ReadValue loads the defaults and both selection maps.
 * ReadSummary and ReadDetails open the two sub-dialogs. ReadValueFor submits and checks the edited
 * filter. Each of these returns a task id at once and answers later through a script callback. The
 * filter in _jparam and the two Guid-to-bool maps are shared by these calls, and GetResult,
 * IsEnabled and GetExpiryDate read them after the dialog closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using App.Core;
using App.Grid;
using App.Mail.Tracking;
using App.Resources;
using Bankruptcy.Core;
using log4net;

namespace App.Views2
{
	/// <summary>
	/// ComVisible lets the Load handler hand this instance to the web view as its scripting object,
	/// so page script can call the public methods.
	/// </summary>
	[ComVisible(true)]
	public class ConfigurationDialog : Form, IReportSource
	{
		UCWebView2Container _webView2Container;
		readonly ProcedureService _reestrHelper;
        /// <summary>
        /// Maps a procedure id to whether it is chosen; only entries with true count. ReadValue and
        /// ReadSummary replace the whole map.
        /// </summary>
        Dictionary<Guid, bool> _selectedReInfos = new Dictionary<Guid, bool>();
        /// <summary>
        /// Same shape for the second selection; ReadValue fills it and ReadDetails replaces it.
        /// </summary>
        Dictionary<Guid, bool> _selectedOtherReInfos = new Dictionary<Guid, bool>();
		readonly IConnectionProvider _obj;
		readonly Guid? _otherManagerId;
		/// <summary>
		/// The current filter: the constructor default at first, then replaced by ReadValue with
		/// the service defaults and by ReadValueFor with what the page sends back.
		/// </summary>
		DateRangeFilter _jparam;
		IContainer _components;
		static ILog _logger = LogManager.GetLogger(typeof(ConfigurationDialog));

		/// <summary>
		/// Returns null unless the dialog closed with OK. Both id lists start empty and are filled
		/// only when their flag is set, and the second list also needs IsSorted to be false.
		/// Example: maps {a:true,b:false} and {c:true}, IncludeHolidays true, IncludeArchived true,
		/// IsSorted true gives included [a] and excluded empty.
		/// </summary>
		public GuidSelection GetResult()
		{
			if (DialogResult != DialogResult.OK)
			{
				return null;
			}

			var result = new GuidSelection();
			result.SetIsEnabled(_jparam.GetIncludeWeekends());
			result.SetOwner(ParentForm);
			result.SetIncludedIds(Enumerable.Empty<Guid>());
			result.SetExcludedIds(Enumerable.Empty<Guid>());

			if (_jparam.GetIncludeHolidays())
			{
				result.SetIncludedIds(_selectedReInfos.Where(x => x.Value).Select(x => x.Key).ToList());
			}
			if (_jparam.GetIncludeArchived() && !_jparam.GetIsSorted())
			{
				result.SetExcludedIds(_selectedOtherReInfos.Where(x => x.Value).Select(x => x.Key).ToList());
			}
			return result;
		}

		public bool IsEnabled()
		{
			return _jparam.GetIncludeDeleted();
		}

		/// <summary>
		/// Returns the start date only while IncludeDeleted is set, otherwise null. With the
		/// constructor default, that date is one day after the dialog was created.
		/// </summary>
		public DateTime? GetExpiryDate()
		{
			if (!_jparam.GetIncludeDeleted())
			{
				return null;
			}
			return _jparam.StartDate;
		}

		/// <summary>
		/// The procedure service opens on the provider's connection once. The default start date
		/// set here lasts only until ReadValue or ReadValueFor replaces the filter.
		/// </summary>
		public ConfigurationDialog(IConnectionProvider obj, Guid? otherManagerId)
		{
			InitializeComponent();

			_obj = obj;
			_otherManagerId = otherManagerId;
			_reestrHelper = new ProcedureService(_obj.Connection());
			_jparam = new DateRangeFilter();
			_jparam.StartDate = DateTime.Now.AddDays(1);
		}

		void ConfigurationDialog_Load(object sender, EventArgs e)
		{
			// The scripting object is set before navigating, so the page can call back as soon as
			// it loads.
			_webView2Container.ObjectForScriptng = this;
			var htmlUri = new Uri(AppPaths.aM());
			var url = htmlUri.ToString();
			_webView2Container.Navigate(url);
		}

		#region Методы для загрузи интерфейса

		/// <summary>
		/// Runs on a pool thread and returns the task id at once; the serialized filter reaches the
		/// page later through ExecSetResultTaskFunc. Page index and size both take the size of the
		/// first map, and min and max rows both take the size of the second. Example: 4 and 2
		/// entries give 4, 4, 2, 2.
		/// </summary>
		public string ReadValue()
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				//значения по умолчанию
				var jparam = _reestrHelper.CreateStatus(_otherManagerId);

				//получим доступные реестры и выбранные
				_selectedReInfos = _reestrHelper.GetAllProcedureFlags(_otherManagerId);
				_selectedOtherReInfos = _reestrHelper.GetClosedFlags(_otherManagerId);

				jparam.SetPageIndex(_selectedReInfos.Count);
				jparam.SetPageSize(_selectedReInfos.Count);
				jparam.SetMinRows(_selectedOtherReInfos.Count);
				jparam.SetMaxRows(_selectedOtherReInfos.Count);

				jparam.SetIsSorted(_obj.IsAvailable());

				var settingsJSON = new Newtonsoft.Json.JsonSerializerSettings();
				settingsJSON.DateFormatString = StringTable.c();

				// Assigned before serializing, so ReadSummary, ReadDetails and GetResult work on
				// this same filter instance.
				_jparam = jparam;

				return Newtonsoft.Json.JsonConvert.SerializeObject(jparam, settingsJSON);
			}).ContinueWith(t =>
			{
				ExecSetResultTaskFunc(task_id, t, StringTable.EWw() + this.Text + StringTable.BJ());
			});
			return task_id.ToString();
		}

		/// <summary>
		/// Counts the entries flagged true; null or empty gives 0. Example: {a:true, b:false,
		/// c:true} gives 2.
		/// </summary>
		int calcCount(Dictionary<Guid, bool> reInfos)
		{
			if (reInfos == null || !reInfos.Any())
			{
				return 0;
			}
			return reInfos.Where(x => x.Value == true).Count();
		}

		string GetName(Dictionary<Guid, bool> reInfos)
		{
			if (reInfos == null || !reInfos.Any())
			{
				return string.Empty;
			}

			// When no entry is true, FirstOrDefault yields a default pair whose key is Guid.Empty,
			// and the check below turns that into an empty string.
			var kv = reInfos.FirstOrDefault(x => x.Value == true);
			if (kv.Key != default(Guid))
			{
				return _reestrHelper.GetProcedureById(kv.Key).ToString();
			}
			else
			{
				return string.Empty;
			}
		}
		#endregion

		#region Методы для HTML

		/// <summary>
		/// The modal WebViewForm must be shown on the UI thread, so the pool task blocks in Invoke
		/// until it closes. On OK the map is replaced, page index takes the total entry count and
		/// page size the true count. Filter text is cleared, then set to the procedure name only
		/// when exactly one entry is true. Example: 5 entries with 1 true gives 5, 1 and that name.
		/// On cancel the page gets null.
		/// </summary>
		public string ReadSummary()
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				var rsf = Invoke(
					new Func<string>(() => {
						var reestrSelForm = new WebViewForm(_reestrHelper, _otherManagerId, _selectedReInfos);
						using (reestrSelForm)
						{
							if (reestrSelForm.ShowDialog(this) == DialogResult.OK)
							{
								_selectedReInfos = reestrSelForm.GetSelectionMap();

								_jparam.SetPageIndex(_selectedReInfos.Count);
								var selCount = calcCount(_selectedReInfos);
								_jparam.SetPageSize(selCount);
								_jparam.SetFilterText(null);
								if (selCount == 1)
								{
									_jparam.SetFilterText(GetName(_selectedReInfos));
								}

								return Newtonsoft.Json.JsonConvert.SerializeObject(_jparam);
							}
							else
							{
								return null;
							}
						}
					})
				);
				return (string)rsf;
			}).ContinueWith(t =>
			{
				ExecSetResultTaskFunc(task_id, t, StringTable.Ewa());
			});

			return task_id.ToString();
		}

		/// <summary>
		/// Follows the same pattern for the second map through SelectionDialog. Min rows takes the
		/// total entry count, max rows the true count, and null goes back to the page on cancel.
		/// </summary>
		public string ReadDetails()
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				var rsf = Invoke(
					new Func<string>(() => {
						var reestrSelForm = new SelectionDialog(_reestrHelper, _otherManagerId, _selectedOtherReInfos);
						using (reestrSelForm)
						{
							if (reestrSelForm.ShowDialog(this) == DialogResult.OK)
							{
								_selectedOtherReInfos = reestrSelForm.GetSelectedItems();

								_jparam.SetMinRows(_selectedOtherReInfos.Count);
								_jparam.SetMaxRows(calcCount(_selectedOtherReInfos));

								return Newtonsoft.Json.JsonConvert.SerializeObject(_jparam);
							}
							else
							{
								return null;
							}
						}
					})
				);
				return (string)rsf;
			}).ContinueWith(t =>
			{
				ExecSetResultTaskFunc(task_id, t, StringTable.EwB());
			});

			return task_id.ToString();
		}

		/// <summary>
		/// Opens the help address with the system's default handler. Any failure is logged and
		/// swallowed, so the dialog stays usable.
		/// </summary>
		public void Clear()
		{
			try
			{
				var urlHelp = Interop.Instruction.InstructionUrlHelper.GetUrl(
					Interop.Instruction.InstructionUrlIds.EZP);

				System.Diagnostics.Process.Start(urlHelp);
			}
			catch (Exception ex)
			{
				_logger.Error(StringTable.EFE(), ex);
			}
		}

		/// <summary>
		/// Closing with Cancel makes GetResult return null.
		/// </summary>
		public void Reset()
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		/// <summary>
		/// Replaces the filter with the page's JSON and checks it on a pool thread. With
		/// IncludeDeleted set, all checks are skipped and the result is OK. Otherwise each failing
		/// check shows its own warning and leaves the result None: no weekend flag and no flagged
		/// selection with a true entry, more than one pending item from the provider, or the
		/// service reporting available.
		/// </summary>
		public string ReadValueFor(string json)
		{
			var task_id = Guid.NewGuid();
			Task.Run(() =>
			{
				//разбираем параметры которые пришли из формы
				var settingsJSON = new Newtonsoft.Json.JsonSerializerSettings();
				settingsJSON.DateFormatString = StringTable.c();

				DateRangeFilter rf = null;

				rf = Newtonsoft.Json.JsonConvert.DeserializeObject<DateRangeFilter>(json, settingsJSON);

				// This tests the filter about to be replaced, so the IsSorted value stored by
				// ReadValue forces IncludeArchived off in the new one.
				if (_jparam.GetIsSorted())
				{
					rf.SetIncludeArchived(false);
				}

				_jparam = rf;

				var dialogResult = DialogResult.OK;

				if (!_jparam.GetIncludeDeleted())
				{
					// Example: IncludeHolidays true but every entry in the first map false gives
					// false.
					var isselectedReInfo = _jparam.GetIncludeHolidays() && calcCount(_selectedReInfos) > 0;
					var isselectedReOInfo = _jparam.GetIncludeArchived() && calcCount(_selectedOtherReInfos) > 0;
					if (!_jparam.GetIncludeWeekends() && !isselectedReInfo && !isselectedReOInfo)
					{
						StringBuilder sb = new StringBuilder();
						sb.AppendLine(StringTable.EWX());
						sb.AppendLine(StringTable.EWx());
						sb.AppendLine(StringTable.EWY());
						sb.AppendLine(StringTable.EWy());

						ExecShowSimpleErrorMsgFunc(sb.ToString());

						dialogResult = DialogResult.None;
					}

					//более одного реестра выбрано
					var countre = _obj.CountPending();
					if (countre > 1)
					{
						ExecShowSimpleErrorMsgFunc(StringTable.EWZ());
						dialogResult = DialogResult.None;
					}

					if (_reestrHelper.IsAvailable())
					{
						ExecShowSimpleErrorMsgFunc(StringTable.EWz());
						dialogResult = DialogResult.None;
					}
				}

				DialogResult = dialogResult;

			}).ContinueWith(t =>
			{
				// A fault shows the error and fires the failure callback with its message.
				// Otherwise OK closes the form, and any other result leaves it open and answers
				// the page with null.
				if (t.IsFaulted)
				{
					ExecShowSimpleErrorMsgFunc(StringTable.EwA() + this.Text + StringTable.BJ(), t.Exception.InnerException);
					this.ExecFunc(StringTable.CIG(), task_id, t.Exception.InnerException.Message);
				}
				else
				{
					if (DialogResult == DialogResult.OK)
					{
						this.Close();
					}
					else
					{
						this.ExecFunc(StringTable.CIg(), task_id, null);
					}
				}
			});
			return task_id.ToString();
		}
		#endregion

		void ExecSetResultTaskFunc<T>(Guid task_id, Task<T> t, string startMsg = null)
		{
			ExecSetResultTaskFunc<T>(task_id.ToString(), t, startMsg);
		}

		/// <summary>
		/// Reports a finished task to the page, passing task_id so the page can match the answer to
		/// its call. A fault shows an error, using the exception's message when startMsg is empty,
		/// and calls the failure function. Success calls the success function with the task result.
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

				this.ExecFunc(StringTable.CIG(), task_id, t.Exception.InnerException.Message);
			}
			else
			{
				this.ExecFunc(StringTable.CIg(), task_id, t.Result);
			}
		}

		/// <summary>
		/// Invoke is used because the callers run on pool threads. If the form has closed, Invoke
		/// throws ObjectDisposedException, which is ignored.
		/// </summary>
		private void ExecShowSimpleErrorMsgFunc(string msg)
		{
			try
			{
				Invoke(new Action(() =>
					MessageDialogs.ShowWarning(this, msg)
				));
			}
			catch (ObjectDisposedException)
			{
				// form has been closed
			}
		}

		private void ExecShowSimpleErrorMsgFunc(string msg, Exception ex)
		{
			try
			{
				Invoke(new Action(() =>
					MessageDialogs.ShowErrorWithOwner(this, msg, ex)
				));
			}
			catch (ObjectDisposedException)
			{
				// form has been closed
			}
		}

		/// <summary>
		/// Returns silently when the form or the web view is disposed or has no handle, since no
		/// page is left to answer. Otherwise it builds the script text and runs it on the UI
		/// thread.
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
			try
			{
				Invoke(action, cb);
			}
			catch (ObjectDisposedException)
			{
				// form has been closed
			}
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

		/// <summary>
		/// The web view fills a fixed-border, non-resizable dialog centred on its parent; the Load
		/// handler does the navigation.
		/// </summary>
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
			_webView2Container.Size = new System.Drawing.Size(770, 492);
			_webView2Container.TabIndex = 0;
			_webView2Container.UserAgent = StringTable.ao();
			// 
			// ConfigurationDialog
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			AutoScaleMode = AutoScaleMode.Dpi;
			ClientSize = new System.Drawing.Size(770, 492);
			Controls.Add(_webView2Container);
			FormBorderStyle = FormBorderStyle.FixedSingle;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = StringTable.EFe();
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = StringTable.EFF();
			Load += ConfigurationDialog_Load;
			ResumeLayout(false);
		}
	}
}
