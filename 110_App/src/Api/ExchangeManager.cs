/*
 * Runs one data exchange for a single manager on a BackgroundWorker and reports its outcome as a
 * Bucket value. The constructor loads the manager and the chosen procedures, and it needs the
 * manager first because the procedure permissions depend on it. StartSync resets the counters,
 * opens the log file and an exchange-log row, and starts the worker. OnDoWork then runs a fixed
 * sequence of numbered steps, each gated by settings and by the shared cancel flag. Every step
 * reports through LogInfo or LogDebug, which write to the run's log file and raise InfoLogged or
 * DebugLogged. OnWorkCompleted closes the log, stores a summary and raises Completed.
 */
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;
using AmaCore;
using App.Appointments;
using App.Bridge;
using App.Calendar2;
using App.Clients;
using App.CreditorDemands;
using App.Data4;
using App.Exposure;
using App.Quarters;
using App.Resources;
using AppointmentSync;
using Contacts;
using CreditorRegistry;
using DataAccess;
using DataSync;
using DataTransferSync;
using DebtorProcedures;
using Efrsb.Messages;
using Newtonsoft.Json;
using Persistence;
using OBVEVO.DataExchange;

namespace Api
{
	/// <summary>
	/// One instance can run several exchanges in turn, because StartSync resets its per-run state.
	/// The worker thread and the calling thread share _cancelRequested, _workerStarted and the log
	/// writer.
	/// </summary>
	public class ExchangeManager
	{
		#region Fields

		/// <summary>
		/// Size units in bytes, each a power of 1024: 1024³, 1024² and 1024.
		/// </summary>
		private const int Gigabyte = 1073741824;

		private const int Megabyte = 1048576;

		private const int Kilobyte = 1024;

		public const int BatchSize = 100;

		public List<GARTARO.Domain.CourtDocInfo> CourtDocuments = new List<GARTARO.Domain.CourtDocInfo>();

		/// <summary>
		/// Built once by LoadManager in the constructor. Its AllowDatamartOffert flag can turn off
		/// all datamart sending for every procedure.
		/// </summary>
		private DataTransferManagerInfo _manager;

		/// <summary>
		/// RequestCancel sets this on the caller's thread and the worker thread reads it. It is
		/// volatile, so the worker sees the change without a lock. Steps either test it and stop
		/// quietly, or call ThrowIfCancelled.
		/// </summary>
		private volatile bool _cancelRequested;

		private DataTransferSettings _settings;

		/// <summary>
		/// A new worker is created on each StartSync. Only its RunWorkerCompleted handler is
		/// detached afterwards.
		/// </summary>
		private BackgroundWorker _worker;

		/// <summary>
		/// Id of the exchange-log row that PrepareLog inserts. CompleteExchangeLog finishes that
		/// row when the run ends.
		/// </summary>
		private Guid _exchangeLogId;

		/// <summary>
		/// Open only between PrepareLog and OnWorkCompleted. Both write paths test it for null, so
		/// messages logged outside a run still reach the events.
		/// </summary>
		private StreamWriter _logWriter;

		/// <summary>
		/// Run counters that StartSync resets and BuildSummary reports. SendDebtorsBatch adds to
		/// this one the counts that SyncDebtors returns.
		/// </summary>
		private int _loadedMessagesCount;

		/// <summary>
		/// Raised by one each time OnAppointmentImported fires during the calendar step.
		/// </summary>
		private int _importedAppointmentsCount;

		/// <summary>
		/// Raised by one for each posted entry in OnEntryPosted.
		/// </summary>
		private int _postedEntriesCount;

		/// <summary>
		/// The exporter for the procedure being exported right now. OnItemsReady and
		/// OnDocumentsFound read it, so it must be set before the syncer's events can fire.
		/// </summary>
		private ExposureExporter _exporter;

		/// <summary>
		/// Starts unsignalled and is reset by StartSync. It is set when OnDoWork begins, or when
		/// PrepareLog fails. RequestCancel blocks on it, so a cancel can't be lost before the
		/// worker runs.
		/// </summary>
		private readonly ManualResetEvent _workerStarted = new ManualResetEvent(false);

		/// <summary>
		/// Win32 CopyFile. Passing true for the last argument makes the copy fail when the target
		/// file already exists.
		/// </summary>
		[DllImport("kernel32.dll", EntryPoint = "CopyFile", CharSet = CharSet.Unicode, SetLastError = true)]
		private static extern bool CopyFile(string existingFileName, string newFileName, bool failIfExists);

		#endregion

		#region Properties

		/// <summary>
		/// Built from the datamart URL in the configuration. Its base_url also goes into the log
		/// messages.
		/// </summary>
		private gartaro.datamart.Client DatamartClient { get; set; }

		/// <summary>
		/// Filled by LoadProcedures. Every step reads this list, and a procedure that failed to
		/// load is absent from it.
		/// </summary>
		private List<DataTransferProcedureInfo> Procedures { get; set; }

		private Guid ExchangeId { get; set; }

		/// <summary>
		/// Gates the two background-task steps, the Word report and the creditor e-mail. It is a
		/// separate value from _settings.IsAutomatic, which CreateExchangeLog stores.
		/// </summary>
		public bool IsAutomatic { get; set; }

		#endregion

		#region Events

		/// <summary>
		/// Both log events start with an empty delegate, so they can be raised without a null
		/// check.
		/// </summary>
		public event Action<string> InfoLogged = delegate { };

		public event Action<string> DebugLogged = delegate { };

		/// <summary>
		/// This event has no default handler, so OnWorkCompleted raises it with a null-conditional
		/// call.
		/// </summary>
		public event Action<Bucket> Completed;

		#endregion

		#region Constructor

		/// <summary>
		/// Throws ArgumentException from LoadManager when the manager row is missing, and throws
		/// from LoadProcedures when the data path is too long. Both happen before any exchange
		/// starts.
		/// </summary>
		public ExchangeManager(DataTransferSettings settings)
		{
			FileStorageBO.CreateDataTransferLogsFolder();
			string datamartUrl = AppConfig.GetInstance().DatamartUrl();
			this.DatamartClient = new gartaro.datamart.Client(datamartUrl);
			this._settings = settings;
			// The manager must be loaded before the procedures, because ApplyDatamartPermissions
			// at the end of LoadProcedures reads _manager.AllowDatamartOffert.
			this._manager = this.LoadManager(this._settings.ManagerId);
			this.LoadProcedures(this._settings.Procedures.ToList());
			if (!this._manager.AllowDatamartOffert)
			{
				// This changes the settings object the caller passed in, so the bidding step in
				// OnDoWork is skipped for a manager who has not accepted.
				this._settings.SendKmForBidding = false;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Adds the date and time, each in its own format, to the message when asked. It writes the
		/// line to the open log file and then raises InfoLogged on whatever thread called it, which
		/// during a run is the worker thread.
		/// </summary>
		private void WriteInfo(bool withTimestamp, string message)
		{
			DateTime now = DateTime.Now;
			string text = string.Empty;
			if (withTimestamp)
			{
				text = string.Format(StringTable.LocalText276(), now.ToString(StringTable.LocalText277()), now.ToString(StringTable.LocalText278()), message);
			}
			else
			{
				text = message;
			}
			if (this._logWriter != null)
			{
				this._logWriter.WriteLine(text);
			}
			this.InfoLogged(text);
		}

		private void LogInfo(string message)
		{
			this.WriteInfo(true, message);
		}

		private void LogInfoFormat(string format, params object[] args)
		{
			this.LogInfo(string.Format(format, args));
		}

		/// <summary>
		/// Works like WriteInfo but raises DebugLogged. Info and debug lines go to the same log
		/// file in the order they were written.
		/// </summary>
		private void WriteDebug(bool withTimestamp, string message)
		{
			DateTime now = DateTime.Now;
			string text = string.Empty;
			if (withTimestamp)
			{
				text = string.Format(StringTable.LocalText276(), now.ToString(StringTable.LocalText277()), now.ToString(StringTable.LocalText278()), message);
			}
			else
			{
				text = message;
			}
			if (this._logWriter != null)
			{
				this._logWriter.WriteLine(text);
			}
			this.DebugLogged(text);
		}

		/// <summary>
		/// Public, so outside code can write into the current run's log too.
		/// </summary>
		public void LogDebug(string message)
		{
			this.WriteDebug(true, message);
		}

		public void LogDebugFormat(string format, params object[] args)
		{
			this.LogDebug(string.Format(format, args));
		}

		private void OnExceptionRaised(object sender, ExceptionEventArgs e)
		{
			this.LogDebug(e.Error.Message);
		}

		private void OnFileTransferProgress(object sender, FileTransferEventArgs e)
		{
			// Shows the byte count in whole kilobytes by integer division. For example, 1536 bytes
			// is shown as 1 and 1023 bytes as 0.
			this.LogInfo(string.Format(StringTable.LocalText279(), e.FileName, e.BytesTransferred / 1024L));
		}

		/// <summary>
		/// Only the error value reaches the exchange log. The exception's stack is not recorded.
		/// </summary>
		private void OnServiceError(object sender, ServiceException e)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendFormat(StringTable.LocalText280(), e.Error).Append(StringTable.LocalText281());
			this.LogDebug(stringBuilder.ToString());
		}

		/// <summary>
		/// ApiException works as the cancellation signal. OnDoWork catches it and turns it into
		/// Bucket.Primary. It is also passed as an Action to outside steps, so they can stop a run
		/// the same way.
		/// </summary>
		private void ThrowIfCancelled()
		{
			if (this._cancelRequested)
			{
				throw new ApiException();
			}
		}

		/// <summary>
		/// A manager who already has complete stored credentials syncs them with the datamart. Any
		/// other manager is registered using the token and contract number from the settings.
		/// </summary>
		private bool AuthorizeManager()
		{
			AuthStore authStore = new AuthStore(DB.g_Connection);
			if (authStore.HasCompleteAuth(this._manager.Id))
			{
				return this.SyncExistingAuth(authStore);
			}
			return this.RegisterAuth(authStore);
		}

		/// <summary>
		/// OnAuthUpdated is attached only for the duration of TrySyncIdentity. Detaching with a new
		/// delegate instance works because delegates compare equal by target and method.
		/// </summary>
		private bool SyncExistingAuth(AuthStore authStore)
		{
			authStore.SubscribeUpdated(new Action<string, string>(this.OnAuthUpdated));
			bool result = authStore.TrySyncIdentity(this.DatamartClient, this._manager.Id);
			if (result)
			{
				this.LogInfo(StringTable.LocalText282());
			}
			else
			{
				this.LogDebug(StringTable.LocalText283());
			}
			authStore.UnsubscribeUpdated(new Action<string, string>(this.OnAuthUpdated));
			return result;
		}

		/// <summary>
		/// Logs the datamart URL and contract number before it tries to assign the credentials. On
		/// failure it writes a debug line and returns false.
		/// </summary>
		private bool RegisterAuth(AuthStore authStore)
		{
			string contractNumber = this._settings.ContractNumber;
			this.LogInfo(string.Format(StringTable.LocalText285(), this.DatamartClient.base_url));
			this.LogInfo(string.Format(StringTable.LocalText286(), contractNumber));
			bool result = authStore.TryAssignAuth(this.DatamartClient, this._manager.Id, this._settings.Token, contractNumber);
			if (result)
			{
				this.LogInfo(StringTable.LocalText282());
				return result;
			}
			this.LogDebug(StringTable.LocalText287());
			return result;
		}

		/// <summary>
		/// The label is chosen by comparing kind with one fixed text. Any other kind gets the
		/// second label.
		/// </summary>
		private void OnAuthUpdated(string message, string kind)
		{
			this.LogInfo(string.Format(StringTable.LocalText285(), this.DatamartClient.base_url));
			this.LogInfo(string.Format(StringTable.LocalText288(), kind.Equals(StringTable.LocalText289()) ? StringTable.LocalText291() : StringTable.LocalText290(), message, StringTable.LocalText292()));
		}

		/// <summary>
		/// Returns true when the process-wide ServicePointManager setting includes TLS 1.1 or TLS
		/// 1.2, either one being enough.
		/// </summary>
		private bool IsModernTlsEnabled()
		{
			SecurityProtocolType tls11 = SecurityProtocolType.Tls11;
			SecurityProtocolType tls12 = SecurityProtocolType.Tls12;
			return ServicePointManager.SecurityProtocol.HasFlag(tls11) || ServicePointManager.SecurityProtocol.HasFlag(tls12);
		}

		/// <summary>
		/// Only 401 Unauthorized gets its own explanation, and every other status gets the generic
		/// one. The header line carries a timestamp, and the detail line is written without one.
		/// </summary>
		private void ReportHttpError(HttpStatusCode status)
		{
			string text = string.Empty;
			switch (status)
			{
			case HttpStatusCode.Unauthorized:
				text = StringTable.LocalText293();
				break;
			default:
				text = StringTable.LocalText294();
				break;
			}
			this.LogDebug(StringTable.LocalText295());
			this.WriteDebug(false, string.Format(StringTable.LocalText296(), text));
		}

		/// <summary>
		/// A null customMessage throws ArgumentNullException. Trailing periods are removed so the
		/// format strings can add their own punctuation. This writes only to the log4net
		/// application log, never to the exchange log file.
		/// </summary>
		private void LogWebException(WebException e, string customMessage)
		{
			if (customMessage == null)
			{
				throw new ArgumentNullException(StringTable.LocalText297());
			}
			string text = customMessage.TrimEnd('.');
			// When a response exists, the message records the response URI, the numeric status and
			// the body. Without a response, as after a connection failure, only the message itself
			// is recorded with the exception.
			if (e.Response != null)
			{
				HttpWebResponse httpWebResponse = (HttpWebResponse)e.Response;
				string uri = httpWebResponse.ResponseUri.ToString();
				int statusCode = (int)httpWebResponse.StatusCode;
				StringBuilder stringBuilder = new StringBuilder();
				stringBuilder.AppendFormat(StringTable.LocalText298(), text);
				stringBuilder.AppendFormat(StringTable.LocalText299(), uri);
				stringBuilder.AppendFormat(StringTable.LocalText300(), statusCode);
				string body = HttpResponseReader.GetResponseStr(httpWebResponse);
				stringBuilder.AppendFormat(StringTable.LocalText301(), body);
				stringBuilder.Append(StringTable.LocalText122());
				Log.Error(stringBuilder.ToString(), e);
				return;
			}
			string message = string.Format(StringTable.LocalText302(), text);
			Log.Error(message, e);
		}

		/// <summary>
		/// Uploads each procedure that has at least one datamart flag, one at a time. A procedure
		/// whose archive can't be built is skipped. A server error or a WebException is logged and
		/// the loop goes on. A null response throws a plain Exception, which neither catch clause
		/// here handles. It leaves the method and OnDoWork ends the run with Bucket.Secondary.
		/// </summary>
		private void UploadToDatamart()
		{
			// The manager's registration number must parse as a positive int, or nothing is
			// uploaded.
			if (!this.IsValidRegistrationNumber(this._manager.ElrolorRegNum))
			{
				this.LogDebug(StringTable.LocalText303());
				return;
			}
			// The same four-flag filter as the count in OnDoWork. ApplyDatamartPermissions has
			// already cleared these flags when the manager has not accepted.
			List<DataTransferProcedureInfo> list = this.Procedures.Where(p => p.AllowSendRegistryToDatamart || p.AllowSendReportToDatamart || p.AllowSendKmToDatamart || p.AllowSendRttToDatamart).ToList();
			JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
			this.LogInfo(StringTable.LocalText304());
			for (int i = 0; i < list.Count; i++)
			{
				// Checked once per procedure, so a cancel stops the upload between two procedures
				// and never in the middle of one.
				this.ThrowIfCancelled();
				DataTransferProcedureInfo procedureInfo = list[i];
				OBVEVO.Domain.Debtor.DebtorInfo debtorInfo = procedureInfo.DebtorInfo;
				this.LogInfo(string.Format(StringTable.LocalText305(), i + 1, procedureInfo.ProcType, procedureInfo.DebtorInfo.FullName));
				byte[] array = null;
				try
				{
					array = DatamartUploader.BuildZipArchive(this._manager, procedureInfo, debtorInfo);
				}
				catch (Exception ex)
				{
					this.LogDebug(ex.Message);
					continue;
				}
				gartaro.datamart.Client.UploadResponce uploadResponce = null;
				try
				{
					// A null archive still leads to an upload call, so the datamart receives the
					// metadata without a file.
					if (array != null)
					{
						this.LogInfo(string.Format(StringTable.LocalText306(), procedureInfo.AllowCTB ? StringTable.LocalText308() : StringTable.LocalText307()));
					}
					else
					{
						this.LogInfo(StringTable.LocalText309());
					}
					gartaro.datamart.Client.UploadInfo info = DatamartUploader.BuildUploadInfo(this._settings.AMAVersion, this._manager, procedureInfo, array);
					Log.Debug(StringTable.LocalText310());
					string login;
					string password;
					// When debug logging is on, the account login and password are swapped for a
					// fixed text while the manager object is serialized, and then put back. Upload
					// therefore still sends the real values.
					if (Log.IsDebugEnabled)
					{
						if (info.manager.GalteNorAccount != null)
						{
							login = info.manager.GalteNorAccount.login;
							password = info.manager.GalteNorAccount.password;
							info.manager.GalteNorAccount.login = StringTable.LocalText311();
							info.manager.GalteNorAccount.password = StringTable.LocalText311();
							Log.DebugFormat(StringTable.LocalText312(), javaScriptSerializer.Serialize(info.manager));
							info.manager.GalteNorAccount.login = login;
							info.manager.GalteNorAccount.password = password;
						}
						else
						{
							Log.DebugFormat(StringTable.LocalText312(), javaScriptSerializer.Serialize(info.manager));
						}
						Log.DebugFormat(StringTable.LocalText313(), javaScriptSerializer.Serialize(info.debtor));
						Log.DebugFormat(StringTable.LocalText314(), javaScriptSerializer.Serialize(info.procedure));
						Log.DebugFormat(StringTable.LocalText315(), info.GartaroVersion);
						Log.DebugFormat(StringTable.LocalText316(), info.allow_ctb);
					}
					uploadResponce = this.DatamartClient.Upload(info);
					// Taken after Upload returns, and used only as the time shown in the error log
					// entry.
					DateTime now = DateTime.Now;
					Log.Debug(StringTable.LocalText317());
					// With an archive the error text is checked. Without an archive any non-null
					// response counts as done. A null response always throws.
					if (uploadResponce != null && array != null)
					{
						if (!string.IsNullOrEmpty(uploadResponce.error_text))
						{
							string text = this.DescribeUploadRequest(info);
							Log.ErrorFormat(StringTable.LocalText318(), uploadResponce.error_text, text, now.ToString(StringTable.LocalText319()));
							this.LogDebug(StringTable.LocalText295());
							this.LogDebug(string.Format(StringTable.LocalText296(), uploadResponce.error_text));
						}
						else
						{
							this.LogInfo(StringTable.LocalText320());
						}
					}
					else if (uploadResponce != null && array == null)
					{
						this.LogInfo(StringTable.LocalText321());
					}
					else
					{
						throw new Exception(StringTable.LocalText322());
					}
					// The file hash is saved, the procedure is marked exported, and the returned
					// login and password are stored on it, only when the server sent no error text.
					if (uploadResponce != null && string.IsNullOrEmpty(uploadResponce.error_text))
					{
						DataExchangeBO.UpdateDataMartFileHash(procedureInfo.DataMartFileHash, procedureInfo.ManProcID);
						procedureInfo.ExportedToDataMart = true;
						procedureInfo.Login = uploadResponce.login;
						procedureInfo.Password = uploadResponce.password;
					}
				}
				catch (gartaro.datamart.Client.Exception ex2)
				{
					Log.Error(StringTable.LocalText323(), ex2);
					this.LogDebug(StringTable.LocalText324());
				}
				catch (WebException ex3)
				{
					if (ex3.Response != null)
					{
						HttpWebResponse httpWebResponse = ex3.Response as HttpWebResponse;
						if (httpWebResponse != null)
						{
							this.ReportHttpError(httpWebResponse.StatusCode);
						}
						else
						{
							this.ReportHttpError(HttpStatusCode.InternalServerError);
						}
					}
					else
					{
						this.LogDebug(StringTable.LocalText325());
					}
					this.LogWebException(ex3, StringTable.LocalText326());
				}
			}
		}

		/// <summary>
		/// Builds a one-line description of a failed request for the error log: the base URL
		/// without its trailing slash, the manager, the debtor and procedure fields. For the
		/// account it records only that one is present, never its login or password.
		/// </summary>
		private string DescribeUploadRequest(gartaro.datamart.Client.UploadInfo info)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(this.DatamartClient.base_url.TrimEnd('/'));
			stringBuilder.AppendFormat(StringTable.LocalText327(), info.allow_ctb);
			if (!string.IsNullOrEmpty(info.GartaroVersion))
			{
				stringBuilder.AppendFormat(StringTable.LocalText328(), info.GartaroVersion);
			}
			stringBuilder.AppendFormat(StringTable.LocalText329(), info.manager.name);
			stringBuilder.AppendFormat(StringTable.LocalText330(), info.manager.surname);
			stringBuilder.Append(StringTable.LocalText331()).Append(info.manager.patronymic);
			stringBuilder.Append(StringTable.LocalText332()).Append(info.manager.efrsb_number);
			if (!string.IsNullOrEmpty(info.manager.inn))
			{
				stringBuilder.Append(StringTable.LocalText333()).Append(info.manager.inn);
			}
			if (info.manager.GalteNorAccount != null)
			{
				stringBuilder.Append(StringTable.LocalText334()).Append(StringTable.LocalText335());
			}
			stringBuilder.Append(StringTable.LocalText336()).Append(info.debtor.name);
			stringBuilder.Append(StringTable.LocalText337()).Append(info.debtor.inn);
			stringBuilder.Append(StringTable.LocalText338()).Append(info.debtor.ogrn);
			stringBuilder.Append(StringTable.LocalText339()).Append(info.debtor.snils);
			stringBuilder.Append(StringTable.LocalText340()).Append(info.procedure.type);
			stringBuilder.Append(StringTable.LocalText341()).Append(info.procedure.case_number);
			return stringBuilder.ToString();
		}

		/// <summary>
		/// int.TryParse leaves result at 0 on failure. So "0", "-5", text that is not a number, and
		/// values beyond int range are all rejected. " 123 " passes, because the default integer
		/// parsing allows surrounding white space.
		/// </summary>
		private bool IsValidRegistrationNumber(string efrsbNum)
		{
			if (string.IsNullOrEmpty(efrsbNum))
			{
				return false;
			}
			int result = 0;
			int.TryParse(efrsbNum, out result);
			return result > 0;
		}

		/// <summary>
		/// Handlers are attached to the sync object first. Procedures with no usable name or no
		/// INN, OGRN or SNILS are logged and left out. The debtor IDs of the rest go to SyncDebtors
		/// in batches of 100, and the counts it returns are added to _loadedMessagesCount.
		/// Exceptions are not caught here. They reach OnDoWork after the finally block has detached
		/// the handlers.
		/// </summary>
		public void SendDebtorsBatch()
		{
			FedresursMessageSync sync = null;
			try
			{
				sync = new FedresursMessageSync(DB.g_Connection);
				sync.FoundOuterMessagesEvent += this.OnDebtorsQueued;
				sync.BatchStarted += this.OnMessagesLoaded;
				sync.UpdateDbEvent += this.OnBatchStarted;
				sync.DebtorProcessed += this.OnCaseMessagesLoaded;
				sync.ProcessFinishedEvent += this.OnBatchFinished;
				sync.RequestError += this.OnDatamartWebError;
				sync.UnexpectedFailed += this.OnUnexpectedError;
				sync.ProcessError += this.OnUnexpectedError;
				// Each handler added here is removed in the finally block from the same event. Keep
				// the two lists in step, or handlers will outlive the call.
				sync.UpdateDbError += this.OnUnexpectedError;
				int batchSize = 100;
				List<Guid> list = new List<Guid>();
				List<DataTransferProcedureInfo> list2 = new List<DataTransferProcedureInfo>();
				// Makes sure the shared heading for skipped procedures is logged only once, before
				// the first skipped entry of either kind.
				bool flag = false;
				foreach (DataTransferProcedureInfo item in this.Procedures)
				{
					// The null-conditional Trim keeps a missing name null and turns a name made
					// only of spaces into an empty string. Either counts as empty in the test
					// below.
					string text = item.DebtorInfo.ShortName?.Trim();
					string text2 = item.DebtorInfo.FullName?.Trim();
					if (string.IsNullOrEmpty(text) && string.IsNullOrEmpty(text2))
					{
						if (!flag)
						{
							this.LogInfo(StringTable.LocalText342());
							flag = true;
						}
						this.LogInfoFormat(StringTable.LocalText343(), item.CaseNo);
						continue;
					}
					string iNN = item.DebtorInfo.INN;
					string oGRN = item.DebtorInfo.OGRN;
					string sNILS = item.DebtorInfo.SNILS;
					if (string.IsNullOrEmpty(iNN) && string.IsNullOrEmpty(oGRN) && string.IsNullOrEmpty(sNILS))
					{
						if (!flag)
						{
							this.LogInfo(StringTable.LocalText342());
							flag = true;
						}
						// The ?? operator falls back to the full name only when the trimmed short
						// name is null. An empty short name is logged as it is.
						this.LogInfoFormat(StringTable.LocalText344(), text ?? text2, item.ProcType);
					}
					else
					{
						list2.Add(item);
					}
				}
				// For example, 250 eligible procedures are sent as batches of 100, 100 and 50. The
				// last, partial batch is sent after the loop.
				foreach (DataTransferProcedureInfo item2 in list2)
				{
					list.Add(item2.DebtorInfo.ID);
					if (list.Count == batchSize)
					{
						this._loadedMessagesCount += sync.SyncDebtors(list, this._settings.ManagerId, this._settings.Token);
						list.Clear();
					}
				}
				if (list.Count > 0)
				{
					this._loadedMessagesCount += sync.SyncDebtors(list, this._settings.ManagerId, this._settings.Token);
				}
			}
			finally
			{
				if (sync != null)
				{
					sync.FoundOuterMessagesEvent -= this.OnDebtorsQueued;
					sync.BatchStarted -= this.OnMessagesLoaded;
					sync.UpdateDbEvent -= this.OnBatchStarted;
					sync.DebtorProcessed -= this.OnCaseMessagesLoaded;
					sync.ProcessFinishedEvent -= this.OnBatchFinished;
					sync.RequestError -= this.OnDatamartWebError;
					sync.UnexpectedFailed -= this.OnUnexpectedError;
					sync.ProcessError -= this.OnUnexpectedError;
					sync.UpdateDbError -= this.OnUnexpectedError;
				}
			}
		}

		private void OnDebtorsQueued(int count)
		{
			this.LogInfoFormat(StringTable.LocalText345(), count);
		}

		private void OnMessagesLoaded(int count)
		{
			this.LogInfoFormat(StringTable.LocalText346(), count);
		}

		private void OnBatchStarted()
		{
			this.LogInfo(StringTable.LocalText347());
		}

		private void OnCaseMessagesLoaded(int count, string caseNo)
		{
			// GetWordEnding picks one of three word forms from count. The chosen form goes into
			// the message together with the case number.
			this.LogInfoFormat(StringTable.LocalText348(), count, StringUtils.GetWordEnding(count, StringTable.LocalText349(), StringTable.LocalText350(), StringTable.LocalText351()), caseNo);
		}

		private void OnBatchFinished()
		{
			this.LogInfo(StringTable.LocalText352());
		}

		/// <summary>
		/// The exception passed in is not logged. The message is built only from three fixed texts.
		/// </summary>
		private void OnConnectionFailure(Exception e)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(StringTable.LocalText353());
			stringBuilder.Append(StringTable.LocalText354());
			stringBuilder.Append(StringTable.LocalText355());
			this.LogDebug(stringBuilder.ToString());
		}

		/// <summary>
		/// Subscribed to three failure events in SendDebtorsBatch. The exception itself is not
		/// logged, only a fixed message.
		/// </summary>
		private void OnUnexpectedError(Exception e)
		{
			this.LogDebug(StringTable.LocalText356());
		}

		/// <summary>
		/// Unlike most steps, this returns quietly on cancel instead of throwing. The final cancel
		/// check in OnDoWork then marks the run as cancelled.
		/// </summary>
		private void ImportAppointments()
		{
			foreach (DataTransferProcedureInfo item in this.Procedures)
			{
				if (this._cancelRequested)
				{
					return;
				}
				this.LogProcedureAppointments(item);
			}
		}

		/// <summary>
		/// Fetches the trade and meeting appointments of one procedure's debtor and logs each one
		/// with its date. Any exception is logged and swallowed, so one bad procedure doesn't stop
		/// the others.
		/// </summary>
		private void LogProcedureAppointments(DataTransferProcedureInfo procedureInfo)
		{
			try
			{
				Guid manProcID = procedureInfo.ManProcID;
				this.LogInfo(StringTable.LocalText357());
				this.LogInfoFormat(StringTable.LocalText358(), procedureInfo.DebtorInfo.ShortName);
				List<GARTARO.Domain.Appointment> list = AppointmentImporter.GetTradeAppointments(manProcID, procedureInfo.DebtorInfo.ID);
				List<GARTARO.Domain.Appointment> list2 = AppointmentImporter.GetMeetingAppointments(manProcID, procedureInfo.DebtorInfo.ID);
				if (list.Count + list2.Count > 0)
				{
					foreach (GARTARO.Domain.Appointment item in list.Concat(list2))
					{
						this.LogInfoFormat(StringTable.LocalText359(), item.ShortDescription, item.AppointmentDate.ToString(StringTable.LocalText277()));
					}
					this.LogInfo(StringTable.LocalText360());
				}
				else
				{
					this.LogInfo(StringTable.LocalText361());
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.LocalText362(), ex);
				this.LogDebug(StringTable.LocalText363());
			}
		}

		/// <summary>
		/// num is the 1-based position of the procedure. Every path adds one to it: skips,
		/// precondition errors and the finally block after posting. For a procedure where the
		/// debtor pays, posting needs a special account (group 1), some debtor entries, and entries
		/// of account type 1. Otherwise it needs a main account (group 0).
		/// </summary>
		private void PostElrolorOutcomes()
		{
			int num = 1;
			foreach (DataTransferProcedureInfo item in this.Procedures)
			{
				this.ThrowIfCancelled();
				this.LogInfo(string.Format(StringTable.LocalText364(), num, item.ProcType, item.DebtorInfo.ShortName));
				try
				{
					if (item.IsDeptorPayer)
					{
						if (!this.HasSpecialAccount(item.ManProcID))
						{
							this.LogInfo(string.Format(StringTable.LocalText365(), num, item.ProcType, item.DebtorInfo.ShortName));
							num++;
							continue;
						}
						if (!this.HasEntries(item.DebtorInfo.ID))
						{
							this.LogInfo(string.Format(StringTable.LocalText366(), num, item.ProcType, item.DebtorInfo.ShortName));
							num++;
							continue;
						}
						if (!this.HasCodedEntries(item.DebtorInfo.ID))
						{
							this.LogInfo(string.Format(StringTable.LocalText367(), num, item.ProcType, item.DebtorInfo.ShortName));
							num++;
							continue;
						}
					}
					else if (!this.HasMainAccount(item.ManProcID))
					{
						this.LogInfo(string.Format(StringTable.LocalText368(), num, item.ProcType, item.DebtorInfo.ShortName));
						num++;
						continue;
					}
				}
				catch (Exception ex)
				{
					this.LogDebug(StringTable.LocalText369());
					Log.Error(StringTable.LocalText369(), ex);
					num++;
					continue;
				}
				// A new processor for each procedure. Its handlers are detached in finally, so a
				// failed posting doesn't leave them attached.
				PostingProcessor processor = new PostingProcessor();
				try
				{
					processor.AddEntryPosted(new PostingProcessor.EntryPostedHandler(this.OnEntryPosted));
					processor.AddItemProcessed(new PostingProcessor.ItemProcessedHandler(this.OnItemProcessed));
					processor.PostAccountingEntries(item.ManProcID, item.IsDeptorPayer, this._settings.UserId, this._settings.IsConfirmedOutcomes);
					this.LogInfo(string.Format(StringTable.LocalText370(), item.ProcType, item.DebtorInfo.ShortName));
				}
				catch (Exception ex2)
				{
					this.LogDebug(StringTable.LocalText371());
					Log.Error(StringTable.LocalText371(), ex2);
				}
				finally
				{
					processor.RemoveEntryPosted(new PostingProcessor.EntryPostedHandler(this.OnEntryPosted));
					processor.RemoveItemProcessed(new PostingProcessor.ItemProcessedHandler(this.OnItemProcessed));
					num++;
				}
			}
		}

		/// <summary>
		/// Fires once per posted entry. The count later appears in the run summary.
		/// </summary>
		private void OnEntryPosted(object sender, TimedAmountEventArgs e)
		{
			this.LogInfo(string.Format(StringTable.LocalText372(), e.GetTimestamp().ToString(StringTable.LocalText277()), e.GetAmount()));
			this._postedEntriesCount++;
		}

		private void OnItemProcessed(TrackedItem item)
		{
			this.LogInfo(string.Format(StringTable.LocalText373(), item.Id, item.Label));
		}

		/// <summary>
		/// Finds the first account row whose account_group is set and equals 0. Rows with a null
		/// group are ignored.
		/// </summary>
		private bool HasMainAccount(Guid manProcID)
		{
			AccountDS accounts = AccountBO.GetAll(manProcID, null, null);
			AccountDS.AccountRow account = null;
			foreach (AccountDS.AccountRow item in accounts.Account)
			{
				if (!item.Isaccount_groupNull() && item.account_group == 0)
				{
					account = item;
					break;
				}
			}
			return account != null;
		}

		/// <summary>
		/// The same scan as HasMainAccount, but it looks for account_group 1.
		/// </summary>
		private bool HasSpecialAccount(Guid manProcID)
		{
			AccountDS accounts = AccountBO.GetAll(manProcID, null, null);
			AccountDS.AccountRow account = null;
			foreach (AccountDS.AccountRow item in accounts.Account)
			{
				if (!item.Isaccount_groupNull() && item.account_group == 1)
				{
					account = item;
					break;
				}
			}
			return account != null;
		}

		private bool HasEntries(Guid debtorID)
		{
			return DeptorAccountBO.GetByDeptorId(debtorID, null).DeptorAccount.Count > 0;
		}

		/// <summary>
		/// Counts only the debtor's account rows of type 1.
		/// </summary>
		private bool HasCodedEntries(Guid debtorID)
		{
			return DeptorAccountBO.GetByDeptorIdAndAccountType(debtorID, 1).DeptorAccount.Count > 0;
		}

		/// <summary>
		/// Returns an empty string when the type row is missing or its short name is null.
		/// </summary>
		private string GetProcedureTypeName(Guid procedureTypeId)
		{
			ProcedureDS procedureTypes = ProcedureBO.GetById(procedureTypeId, (IDbTransaction)null, (IDbConnection)null);
			string result = string.Empty;
			if (procedureTypes.Procedure.Count > 0)
			{
				result = !procedureTypes.Procedure[0].IsshortnameNull() ? procedureTypes.Procedure[0].shortname : string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Returns early when the user's calendar access is not authorized. After that, handlers
		/// are attached and the sync runs. Two of the handlers call ThrowIfCancelled, and they are
		/// where this step checks for cancellation.
		/// </summary>
		private void SyncCalendar()
		{
			CalendarSyncService calendarSync = null;
			try
			{
				calendarSync = new CalendarSyncService(this._settings.UserId);
				if (!calendarSync.IsAuthorized())
				{
					this.LogInfo(StringTable.LocalText374());
					return;
				}
				calendarSync.AddAppointmentImported(new CalendarSyncService.AppointmentImportedHandler(this.OnAppointmentImported));
				calendarSync.AddAppointmentUploaded(new CalendarSyncService.AppointmentUploadedHandler(this.OnAppointmentSynced));
				calendarSync.AddGoogleEventsFetched(new CalendarSyncService.GoogleEventsFetchedHandler(this.OnGoogleEventsFetched));
				calendarSync.AddLocalChangesPrepared(new CalendarSyncService.LocalChangesPreparedHandler(this.OnLocalChangesPrepared));
				calendarSync.AddSyncPhaseCompleted(new CalendarSyncService.SyncPhaseHandler(this.OnSyncPhaseCompleted));
				calendarSync.AddSyncCompleted(new CalendarSyncService.SyncCompletedHandler(this.OnSyncCompleted));
				calendarSync.AddAppointmentSyncFailed(new CalendarSyncService.AppointmentSyncFailedHandler(this.OnAppointmentSyncFailed));
				calendarSync.AddMergeStarting(new CalendarSyncService.MergeStartingHandler(this.OnMergeStarting));
				calendarSync.AddMergeCompleted(new CalendarSyncService.MergeCompletedHandler(this.OnMergeCompleted));
				calendarSync.AddAppointmentMerged(new CalendarSyncService.AppointmentMergedHandler(this.OnAppointmentSynced));
				calendarSync.SyncAppointments(false);
			}
			finally
			{
				if (calendarSync != null)
				{
					calendarSync.RemoveAppointmentImported(new CalendarSyncService.AppointmentImportedHandler(this.OnAppointmentSynced));
					calendarSync.RemoveAppointmentUploaded(new CalendarSyncService.AppointmentUploadedHandler(this.OnAppointmentSynced));
					calendarSync.RemoveGoogleEventsFetched(new CalendarSyncService.GoogleEventsFetchedHandler(this.OnGoogleEventsFetched));
					calendarSync.RemoveLocalChangesPrepared(new CalendarSyncService.LocalChangesPreparedHandler(this.OnLocalChangesPrepared));
					calendarSync.RemoveSyncPhaseCompleted(new CalendarSyncService.SyncPhaseHandler(this.OnSyncPhaseCompleted));
					calendarSync.RemoveSyncCompleted(new CalendarSyncService.SyncCompletedHandler(this.OnSyncCompleted));
					calendarSync.RemoveAppointmentSyncFailed(new CalendarSyncService.AppointmentSyncFailedHandler(this.OnAppointmentSyncFailed));
					calendarSync.RemoveMergeStarting(new CalendarSyncService.MergeStartingHandler(this.OnMergeStarting));
					calendarSync.RemoveMergeCompleted(new CalendarSyncService.MergeCompletedHandler(this.OnMergeCompleted));
					calendarSync.RemoveAppointmentMerged(new CalendarSyncService.AppointmentMergedHandler(this.OnAppointmentSynced));
				}
			}
		}

		/// <summary>
		/// Only imported appointments are counted. Uploaded and merged ones are only logged,
		/// through OnAppointmentSynced.
		/// </summary>
		private void OnAppointmentImported(GARTARO.Domain.Appointment appointment)
		{
			this._importedAppointmentsCount++;
			this.OnAppointmentSynced(appointment);
		}

		private void OnAppointmentSynced(GARTARO.Domain.Appointment appointment)
		{
			this.LogInfo(string.Format(StringTable.LocalText375(), appointment.ShortDescription, appointment.AppointmentDate.ToString(StringTable.LocalText142())));
		}

		/// <summary>
		/// Writes three debug lines: a header, the appointment's description with its date, and the
		/// exception message.
		/// </summary>
		private void OnAppointmentSyncFailed(GARTARO.Domain.Appointment appointment, Exception ex)
		{
			this.LogDebug(StringTable.LocalText376());
			DateTime appointmentDate = appointment.AppointmentDate;
			string text = appointmentDate.ToString(StringTable.LocalText142());
			this.LogDebug(string.Format(StringTable.LocalText377(), appointment.ShortDescription, text));
			this.LogDebug(string.Format(StringTable.LocalText378(), ex.Message));
		}

		private void OnGoogleEventsFetched()
		{
			this.ThrowIfCancelled();
			this.LogInfo(StringTable.LocalText379());
		}

		private void OnLocalChangesPrepared()
		{
			this.LogInfo(StringTable.LocalText380());
		}

		private void OnSyncPhaseCompleted()
		{
			this.ThrowIfCancelled();
			this.LogInfo(StringTable.LocalText381());
		}

		private void OnSyncCompleted()
		{
			this.LogInfo(StringTable.LocalText382());
		}

		private void OnMergeStarting()
		{
			this.LogInfo(StringTable.LocalText383());
		}

		private void OnMergeCompleted()
		{
			this.LogInfo(StringTable.LocalText384());
		}

		/// <summary>
		/// _workerStarted is set first so that a waiting RequestCancel is released. The run ends as
		/// Tertiary by default. It becomes Secondary when the datamart message step fails or an
		/// exception escapes, and Primary on cancel. partNumber grows only for steps that ran, so
		/// the shown numbers have no gaps. For example, with the calendar step off, the message
		/// download becomes step II.
		/// </summary>
		private void OnDoWork(object sender, DoWorkEventArgs e)
		{
			this._workerStarted.Set();
			Bucket state = Bucket.Tertiary;
			// The number of procedures that still have a datamart flag. It decides whether
			// authorization and upload are tried at all.
			int num = this.Procedures.Where(p => p.AllowSendRegistryToDatamart || p.AllowSendReportToDatamart || p.AllowSendKmToDatamart || p.AllowSendRttToDatamart).Count();
			string partSeparator = StringTable.LocalText385();
			int partNumber = 1;
			this.LogInfo(StringTable.LocalText386());
			this.LogInfo(partSeparator);
			try
			{
				this.LogInfo(string.Format(StringTable.LocalText387(), FormatStepNumber(partNumber)));
				bool flag = true;
				if (num > 0)
				{
					// A failed authorization skips the upload but not the rest of the run. The
					// later steps still run.
					flag = this.AuthorizeManager();
					if (!this._cancelRequested && flag)
					{
						this.UploadToDatamart();
						this.LogInfo(StringTable.LocalText388());
					}
				}
				else
				{
					this.LogInfo(StringTable.LocalText389());
					this.LogInfo(StringTable.LocalText388());
				}
				this.LogInfo(partSeparator);
				partNumber++;
				if (!this._cancelRequested && this._settings.ShouldSyncWithGoogleCalendar)
				{
					this.LogInfo(string.Format(StringTable.LocalText390(), FormatStepNumber(partNumber)));
					this.SyncCalendar();
					this.LogInfo(string.Format(StringTable.LocalText391(), new object[0]));
					this.LogInfo(partSeparator);
					partNumber++;
				}
				// This setting gates two steps in turn, first the message download and then the
				// appointment import.
				if (!this._cancelRequested && this._settings.DownloadEfrsbMessage)
				{
					this.LogInfo(string.Format(StringTable.LocalText392(), FormatStepNumber(partNumber)));
					this.SendDebtorsBatch();
					this.LogInfo(StringTable.LocalText393());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.DownloadEfrsbMessage)
				{
					this.LogInfo(string.Format(StringTable.LocalText394(), FormatStepNumber(partNumber)));
					this.ImportAppointments();
					this.LogInfo(StringTable.LocalText395());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.AddElrolorOutcomes)
				{
					this.LogInfo(string.Format(StringTable.LocalText396(), FormatStepNumber(partNumber)));
					this.PostElrolorOutcomes();
					this.LogInfo(StringTable.LocalText397());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				// This block runs two numbered steps in turn: first all procedures, then only
				// those whose ProcedureId passes RecordHelper.IsJointProperty.
				if (!this._cancelRequested && this._settings.AutomationEfrsbMessageInManagerProcedureProps)
				{
					this.LogInfo(string.Format(StringTable.LocalText172(), FormatStepNumber(partNumber), StringTable.LocalText398()));
					EfrsbSync.SyncProcedures(this.Procedures, new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
					this.LogInfo(StringTable.LocalText399());
					this.LogInfo(partSeparator);
					partNumber++;
					this.LogInfo(string.Format(StringTable.LocalText172(), FormatStepNumber(partNumber), StringTable.LocalText400()));
					EfrsbSync.SyncProceduresByType(this.Procedures.Where(p => RecordHelper.IsJointProperty(p.ProcedureId)).ToList(), new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
					this.LogInfo(StringTable.LocalText401());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.AutomationEfrsbMessageInMeetingProps)
				{
					this.LogInfo(string.Format(StringTable.LocalText172(), FormatStepNumber(partNumber), StringTable.LocalText402()));
					EfrsbSync.SyncProceduresGrouped(this.Procedures, new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
					this.LogInfo(StringTable.LocalText403());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.AutomationEfrsbMessageInCreditorClaimAboutReceiving)
				{
					this.LogInfo(string.Format(StringTable.LocalText172(), FormatStepNumber(partNumber), StringTable.LocalText404()));
					CreditorDemandReceiver.Run(this.Procedures, new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
					this.LogInfo(StringTable.LocalText405());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.AutomationEfrsbMessageInCreditorClaimAboutInclusion)
				{
					this.LogInfo(string.Format(StringTable.LocalText172(), FormatStepNumber(partNumber), StringTable.LocalText406()));
					ProcedureMatcher.Synchronize(this.Procedures, new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
					this.LogInfo(StringTable.LocalText407());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				// This setting gates sending debt analytics and then receiving them. Both steps
				// log the same closing text.
				if (!this._cancelRequested && this._settings.IsSendDebtorsDebt)
				{
					this.LogInfo(string.Format(StringTable.LocalText408(), FormatStepNumber(partNumber)));
					this.SendDebtAnalytics();
					this.LogInfo(StringTable.LocalText409());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.IsSendDebtorsDebt)
				{
					this.LogInfo(string.Format(StringTable.LocalText410(), FormatStepNumber(partNumber)));
					this.ReceiveDebtAnalytics();
					this.LogInfo(StringTable.LocalText409());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				// A non-empty ContentSyncPath turns on both file steps: first the flag refresh,
				// then the file import.
				if (!this._cancelRequested && this._settings.ContentSyncPath != string.Empty && this._settings.ContentSyncPath != null)
				{
					this.LogInfo(string.Format(StringTable.LocalText411(), FormatStepNumber(partNumber)));
					this.RefreshFileFlags();
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.ContentSyncPath != string.Empty && this._settings.ContentSyncPath != null)
				{
					this.LogInfo(string.Format(StringTable.LocalText412(), FormatStepNumber(partNumber)));
					this.ImportContentFiles();
					this.LogInfo(StringTable.LocalText413());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.SendKmForBidding)
				{
					this.LogInfo(string.Format(StringTable.LocalText414(), FormatStepNumber(partNumber)));
					this.ExportPropertyForBidding();
					this.LogInfo(StringTable.LocalText415());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this._settings.LoadControlPersons)
				{
					this.LogInfo(string.Format(StringTable.LocalText416(), FormatStepNumber(partNumber)));
					// A false result, including when no procedure has a matching type, marks the
					// run Secondary but does not stop the later steps.
					if (!this.SendEfrsbMessagesToDatamart())
					{
						state = Bucket.Secondary;
					}
					this.LogInfo(StringTable.LocalText417());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				if (!this._cancelRequested && this.IsAutomatic)
				{
					// BackgroundTasksSettings may be null. The ?. and ?? false turn that into
					// "disabled".
					if (this._settings.BackgroundTasksSettings?.IsSaveReportInWord ?? false)
					{
						this.LogInfo(FormatStepNumber(partNumber) + StringTable.LocalText418());
						this.LogInfo(StringTable.LocalText419());
						WordReportJob.RunSaveInWord(this._settings, new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
						this.LogInfo(StringTable.LocalText420());
						this.LogInfo(partSeparator);
						partNumber++;
					}
				}
				if (!this._cancelRequested && this.IsAutomatic)
				{
					if (this._settings.BackgroundTasksSettings?.IsAutomaticSendingReportsToCreditorsByEmail ?? false)
					{
						this.LogInfo(FormatStepNumber(partNumber) + StringTable.LocalText421());
						this.LogInfo(StringTable.LocalText422());
						CreditorEmailJob.RunCreditorEmail(this._settings, new Action(this.ThrowIfCancelled), new Action<string>(this.LogInfo), new Action<string>(this.LogDebug));
						this.LogInfo(StringTable.LocalText423());
						this.LogInfo(partSeparator);
						partNumber++;
					}
				}
				if (!this._cancelRequested && AppConfig.GetInstance().ShowEvronoButton)
				{
					this.LogInfo(string.Format(StringTable.LocalText424(), FormatStepNumber(partNumber)));
					try
					{
						// Each returned line carries one of two marker prefixes. Lines with the
						// first marker go to the info log and lines with the second to the debug
						// log, both without the marker. Lines with neither marker are dropped.
						// Errors here are logged and the run goes on.
						List<string> list = EvronoModuleHost.ProcessEvronoData(DB.g_Connection.ConnectionString);
						string text = StringTable.LocalText425();
						string text2 = StringTable.LocalText426();
						foreach (string item in list)
						{
							if (item.StartsWith(text))
							{
								this.LogInfo(item.Substring(text.Length));
							}
							if (item.StartsWith(text2))
							{
								this.LogDebug(item.Substring(text2.Length));
							}
						}
					}
					catch (Exception ex3)
					{
						string message = string.Format(StringTable.LocalText427(), ex3.Message);
						Log.Error(message, ex3);
						this.LogDebug(StringTable.LocalText428());
					}
					this.LogInfo(StringTable.LocalText429());
					this.LogInfo(partSeparator);
					partNumber++;
				}
				// Catches a cancel that some step noticed only by returning quietly, without
				// throwing ApiException.
				if (this._cancelRequested)
				{
					e.Cancel = true;
					state = Bucket.Primary;
					this.OnCancelled();
				}
			}
			catch (ApiException)
			{
				e.Cancel = true;
				state = Bucket.Primary;
				this.OnCancelled();
			}
			catch (Exception ex4)
			{
				state = Bucket.Secondary;
				string message2 = string.Format(StringTable.LocalText430(), ex4.Message);
				Log.ErrorFormat(message2, ex4);
				Log.Error(ex4.StackTrace);
				this.LogDebug(StringTable.LocalText431());
			}
			// Set even when e.Cancel is true. In that case BackgroundWorker would throw if Result
			// were read, so OnWorkCompleted checks e.Cancelled first.
			e.Result = state;
		}

		/// <summary>
		/// Public and static, so step headings elsewhere can use the same numbering. It delegates
		/// to StringUtils.ToRomanNumber.
		/// </summary>
		public static string FormatStepNumber(int partNumber)
		{
			return StringUtils.ToRomanNumber(partNumber);
		}

		/// <summary>
		/// Runs three independent passes, one each for debts, item records and account
		/// transactions. Each pass first clears every pinned-file flag in its table, then sets the
		/// flag again for each record whose folder holds a matching file. That way, records whose
		/// files are gone end up false. Each pass has its own try, so a failure in one pass doesn't
		/// stop the next. The manager list is loaded outside any try.
		/// </summary>
		private void RefreshFileFlags()
		{
			ManagerDS managers = ManagerBO.GetAll(null);
			try
			{
				DeptorDebtsBO.UpdateHasPinnedFileAllToFalse();
				List<string> list = new List<string>();
				foreach (ManagerDS.ManagerRow item in managers.Manager)
				{
					list.Add(FileStorageBO.GetManagerFolderPath(item.manager_id, (IDbTransaction)null));
				}
				List<string> list2 = new List<string>();
				foreach (string item2 in list)
				{
					if (Directory.Exists(item2))
					{
						list2.AddRange(Directory.GetDirectories(item2));
					}
				}
				foreach (string item3 in list2)
				{
					// Looks at a fixed subfolder inside each manager's subfolder. Its child
					// folders are named after record Guids.
					string path = Path.Combine(item3, StringTable.LocalText432());
					if (!Directory.Exists(path))
					{
						continue;
					}
					foreach (string path2 in Directory.GetDirectories(path))
					{
						// A folder counts only if it directly holds a file that matches the
						// pattern and whose name does not end with the excluded suffix.
						if (Directory.GetFiles(path2, StringTable.LocalText433(), SearchOption.TopDirectoryOnly).Where(f => !f.EndsWith(StringTable.LocalText449())).Count() > 0)
						{
							try
							{
								// The folder name must parse as a Guid. A FormatException for any
								// other name is logged and the scan moves on to the next folder.
								DeptorDebtsBO.UpdateHasPinnedFile(new Guid(Path.GetFileName(path2)), true, (IDbTransaction)null);
							}
							catch (ArgumentNullException ex)
							{
								Log.Error(StringTable.LocalText434(), ex);
							}
							catch (FormatException ex2)
							{
								Log.Error(StringTable.LocalText435(), ex2);
							}
							catch (Exception ex3)
							{
								Log.Error(ex3);
							}
						}
					}
				}
			}
			catch (ArgumentNullException ex4)
			{
				Log.Error(StringTable.LocalText436(), ex4);
			}
			catch (FormatException ex5)
			{
				Log.Error(StringTable.LocalText437(), ex5);
			}
			catch (Exception e)
			{
				Log.Error(StringTable.LocalText438(), e);
			}
			try
			{
				ItemListBO.UpdateHasPinnedFileAllToFalse();
				List<string> list3 = new List<string>();
				foreach (ManagerDS.ManagerRow item4 in managers.Manager)
				{
					list3.Add(FileStorageBO.GetManagerFolderPath(item4.manager_id, (IDbTransaction)null));
				}
				List<string> list4 = new List<string>();
				foreach (string item5 in list3)
				{
					if (Directory.Exists(item5))
					{
						list4.AddRange(Directory.GetDirectories(item5));
					}
				}
				foreach (string item6 in list4)
				{
					string path3 = Path.Combine(item6, StringTable.LocalText432());
					if (!Directory.Exists(path3))
					{
						continue;
					}
					foreach (string path4 in Directory.GetDirectories(path3))
					{
						if (Directory.GetFiles(path4, StringTable.LocalText433(), SearchOption.TopDirectoryOnly).Where(f => !f.EndsWith(StringTable.LocalText449())).Count() > 0)
						{
							try
							{
								ItemListBO.UpdateHasPinnedFile(new Guid(Path.GetFileName(path4)), true, (IDbTransaction)null);
							}
							catch (ArgumentNullException ex6)
							{
								Log.Error(StringTable.LocalText434(), ex6);
							}
							catch (FormatException ex7)
							{
								Log.Error(StringTable.LocalText435(), ex7);
							}
							catch (Exception ex8)
							{
								Log.Error(ex8);
							}
						}
					}
				}
			}
			catch (ArgumentNullException ex9)
			{
				Log.Error(StringTable.LocalText439(), ex9);
			}
			catch (FormatException ex10)
			{
				Log.Error(StringTable.LocalText440(), ex10);
			}
			catch (Exception e2)
			{
				Log.Error(StringTable.LocalText441(), e2);
			}
			try
			{
				AccountTransactionBO.UpdateHasPinnedFileAllToFalse();
				List<string> list5 = new List<string>();
				foreach (ManagerDS.ManagerRow item7 in managers.Manager)
				{
					list5.Add(FileStorageBO.GetManagerFolderPath(item7.manager_id, (IDbTransaction)null));
				}
				List<string> list6 = new List<string>();
				foreach (string item8 in list5)
				{
					if (Directory.Exists(item8))
					{
						list6.AddRange(Directory.GetDirectories(item8));
					}
				}
				foreach (string item9 in list6)
				{
					Directory.GetDirectories(item9);
					string path5 = Path.Combine(item9, StringTable.LocalText442());
					if (!Directory.Exists(path5))
					{
						continue;
					}
					// Transactions sit one level deeper than in the other two passes: subfolder,
					// then a group folder, then a folder named by the transaction Guid.
					foreach (string path6 in Directory.GetDirectories(path5))
					{
						foreach (string path7 in Directory.GetDirectories(path6))
						{
							if (Directory.GetFiles(path7, StringTable.LocalText433(), SearchOption.TopDirectoryOnly).Where(f => !f.EndsWith(StringTable.LocalText449())).Count() > 0)
							{
								try
								{
									AccountTransactionBO.UpdateHasPinnedFile(new Guid(Path.GetFileName(path7)), true, (IDbTransaction)null);
								}
								catch (ArgumentNullException ex11)
								{
									Log.Error(StringTable.LocalText434(), ex11);
								}
								catch (FormatException ex12)
								{
									Log.Error(StringTable.LocalText435(), ex12);
								}
								catch (Exception ex13)
								{
									Log.Error(ex13);
								}
							}
						}
					}
				}
			}
			catch (ArgumentNullException ex14)
			{
				Log.Error(StringTable.LocalText443(), ex14);
			}
			catch (FormatException ex15)
			{
				Log.Error(StringTable.LocalText444(), ex15);
			}
			catch (Exception e3)
			{
				Log.Error(StringTable.LocalText445(), e3);
			}
		}

		/// <summary>
		/// Scans ContentSyncPath recursively for metadata files. It pairs each one with the data
		/// file whose path comes from replacing one suffix text, and reads the metadata as JSON.
		/// Then it copies the data file and the metadata into the photo folder of every procedure
		/// that matches it. Each metadata file is handled in its own try, so a bad file only logs
		/// and the scan goes on. num counts the data files copied.
		/// </summary>
		private void ImportContentFiles()
		{
			string tempFolder = AppConfig.GetInstance().DataRootFolder;
			string sourcePath = this._settings.ContentSyncPath;
			Log.DebugFormat(StringTable.LocalText446(), tempFolder);
			Log.DebugFormat(StringTable.LocalText447(), sourcePath);
			int num = 0;
			using (FindFiles.FileSystemEnumerator reader = new FindFiles.FileSystemEnumerator(sourcePath, StringTable.LocalText448(), true))
			{
				foreach (object[] item in reader.Matches())
				{
					string text = string.Empty;
					try
					{
						string fileName = Path.GetFileName(item[0].ToString());
						// fileName is the metadata file's name and fileName2 the data file's name.
						// The two differ only by the replaced suffix.
						string fileName2 = Path.GetFileName(fileName.Replace(StringTable.LocalText449(), StringTable.LocalText81()));
						string text2 = item[0].ToString();
						string path = text2.Replace(StringTable.LocalText449(), StringTable.LocalText81());
						text = path;
						// The size of the data file itself, or -1 while it is not yet synced.
						FileInfo fileInfo = new FileInfo(path);
						long num2 = fileInfo.Exists ? fileInfo.Length : -1;
						string text3 = string.Empty;
						OBVEVO.DataExchange.DataTransferForm.ContentSyncModel.BndFileModel model;
						try
						{
							text3 = File.ReadAllText(text2, Encoding.UTF8);
							model = JsonConvert.DeserializeObject<OBVEVO.DataExchange.DataTransferForm.ContentSyncModel.BndFileModel>(text3);
						}
						catch
						{
							if (string.IsNullOrEmpty(text3))
							{
								CopyFile(StringTable.LocalText450() + text2, Path.Combine(tempFolder, fileName), true);
								string text4 = File.ReadAllText(Path.Combine(tempFolder, fileName), Encoding.UTF8);
								File.Delete(Path.Combine(tempFolder, fileName));
								model = JsonConvert.DeserializeObject<OBVEVO.DataExchange.DataTransferForm.ContentSyncModel.BndFileModel>(text4);
							}
							else
							{
								throw;
							}
						}
						foreach (DataTransferProcedureInfo item2 in this.Procedures)
						{
							string text5 = string.Empty;
							string text6 = string.Empty;
							// The match key is chosen in order: INN when both sides have one,
							// otherwise OGRN, otherwise the full name. Once INN is chosen, a
							// different INN means no match, even if the OGRN values agree.
							if (!string.IsNullOrEmpty(model.Должник.ИНН) && !string.IsNullOrEmpty(item2.DebtorInfo.INN))
							{
								text5 = model.Должник.ИНН;
								text6 = item2.DebtorInfo.INN;
							}
							else if (!string.IsNullOrEmpty(model.Должник.ОГРН) && !string.IsNullOrEmpty(item2.DebtorInfo.OGRN))
							{
								text5 = model.Должник.ОГРН;
								text6 = item2.DebtorInfo.OGRN;
							}
							else if (!string.IsNullOrEmpty(model.Должник.Наименование) && !string.IsNullOrEmpty(item2.DebtorInfo.FullName))
							{
								text5 = model.Должник.Наименование;
								text6 = item2.DebtorInfo.FullName;
							}
							// The procedure type must also equal the mapped procedure-type label
							// from the metadata. Matching the key alone is not enough.
							if (!string.IsNullOrEmpty(text5) && !string.IsNullOrEmpty(text6) && text5 == text6 && item2.ProcType == ConversionHelper.MapLabel(model.Тип_процедуры))
							{
								string text7 = string.Empty;
								ShellFileCopy.EnsureDirectory(item2.PhotosFolder);
								Guid objectId;
								// Files for an asset go into a subfolder named after its object
								// ID. When that ID is Guid.Empty, the folder is named after
								// Идентификатор_Задолженности. Without an asset object the files
								// go straight into PhotosFolder.
								if (model.Объект_конкурсной_массы != null)
								{
									if (model.Объект_конкурсной_массы.ID_Объекта != Guid.Empty)
									{
										string photosFolder = item2.PhotosFolder;
										objectId = model.Объект_конкурсной_массы.ID_Объекта;
										text7 = Path.Combine(photosFolder, objectId.ToString());
										ShellFileCopy.EnsureDirectory(text7.ToString());
									}
									else
									{
										string photosFolder2 = item2.PhotosFolder;
										objectId = model.Объект_конкурсной_массы.Идентификатор_Задолженности;
										text7 = Path.Combine(photosFolder2, objectId.ToString());
										ShellFileCopy.EnsureDirectory(text7.ToString());
									}
								}
								else
								{
									text7 = item2.PhotosFolder;
								}
								string text8 = Path.Combine(text7, fileName);
								string path2 = Path.Combine(text7, fileName2);
								text7 = string.Empty;
								// Copies only when the data file's size equals the size declared
								// in the metadata, and the metadata has not already been placed.
								// That placed metadata file acts as the marker that prevents
								// repeat imports. It is copied last, after the data file is
								// confirmed present.
								if (num2 == model.Размер_связанного_файла && !File.Exists(text8))
								{
									CopyFile(StringTable.LocalText450() + path, path2, true);
									// Counted only when the data file really shows up at its
									// destination. Only then is the metadata copied beside it.
									if (File.Exists(path2))
									{
										num++;
										this.LogInfo(string.Format(StringTable.LocalText451(), fileName2, model.Должник.Наименование, ConversionHelper.MapLabel(model.Тип_процедуры)));
										CopyFile(StringTable.LocalText450() + text2, text8, true);
									}
								}
							}
						}
					}
					catch (Exception ex)
					{
						this.LogDebug(string.Format(StringTable.LocalText452(), text));
						Log.ErrorFormat(string.Format(StringTable.LocalText453(), text, ex), new object[0]);
					}
				}
			}
			// With nothing copied, an extra message says so before the closing line.
			if (num == 0)
			{
				this.LogInfo(StringTable.LocalText454());
			}
			this.LogInfo(StringTable.LocalText455());
		}

		/// <summary>
		/// Unlike AuthorizeManager, this uses _settings.ManagerId, and stored credentials must also
		/// be of one fixed kind. Any other kind writes explanations to the debug log and returns
		/// false, so the bidding export does nothing.
		/// </summary>
		private bool EnsureDatamartAuth()
		{
			bool result = false;
			AuthStore authStore = new AuthStore(DB.g_Connection);
			if (authStore.HasCompleteAuth(this._settings.ManagerId))
			{
				if (authStore.GetAuthKind(this._settings.ManagerId) == StringTable.LocalText289())
				{
					result = this.SyncExistingAuth(authStore);
				}
				else
				{
					this.LogInfoFormat(StringTable.LocalText285(), this.DatamartClient.base_url);
					this.LogDebug(StringTable.LocalText456());
					this.LogDebug(StringTable.LocalText457());
					this.LogDebug(StringTable.LocalText458());
					this.LogDebug(StringTable.LocalText459());
					return false;
				}
			}
			else
			{
				result = this.RegisterAuth(authStore);
			}
			return result;
		}

		/// <summary>
		/// number counts only the procedures flagged for bidding, starting at 1. A WebException
		/// without a response is rethrown by ExportProcedureProperty. It is caught here and
		/// silently ends the loop for the remaining procedures. A cancel returns before _exporter
		/// is cleared.
		/// </summary>
		private void ExportPropertyForBidding()
		{
			if (!this.EnsureDatamartAuth())
			{
				return;
			}
			int num = 0;
			try
			{
				foreach (DataTransferProcedureInfo item in this.Procedures)
				{
					if (this._cancelRequested)
					{
						return;
					}
					if (item.SendKmForBidding)
					{
						num++;
						this.ExportProcedureProperty(item, num);
					}
				}
			}
			catch (WebException)
			{
			}
			this._exporter = null;
		}

		/// <summary>
		/// _exporter is assigned before the syncer is built and subscribed, because the syncer's
		/// handlers read it. After the exposure objects are synced, the local bidding flags are
		/// brought in line with what the datamart now shows. Handlers are always detached in
		/// finally.
		/// </summary>
		private void ExportProcedureProperty(DataTransferProcedureInfo procedureInfo, int number)
		{
			this._exporter = new ExposureExporter(procedureInfo);
			gartaro.datamart.Обмен_данных_экспозиции_КМ syncer = new gartaro.datamart.Обмен_данных_экспозиции_КМ(this._exporter, this.DatamartClient);
			try
			{
				this.Subscribe(this._exporter);
				this.Subscribe(syncer);
				this.LogInfoFormat(StringTable.LocalText460(), number, procedureInfo.DebtorInfo.ShortName);
				syncer.Синхронизировать_объекты_КМ_на_экспозицию(this._exporter.GetCaption());
				this.SyncAccessFlags(this._exporter.GetCaption(), procedureInfo.ManProcID);
				this.LogInfo(StringTable.LocalText461());
			}
			catch (gartaro.datamart.Client.Exception ex)
			{
				this.OnDatamartError(ex);
			}
			catch (WebException ex2)
			{
				this.OnDatamartWebError(ex2);
				// A WebException with a response affects only this procedure. Without a response
				// it propagates and ends the loop in ExportPropertyForBidding.
				if (ex2.Response == null)
				{
					throw ex2;
				}
			}
			catch (DataAccessException ex3)
			{
				Log.Error(StringTable.LocalText462(), ex3);
				this.LogDebug(StringTable.LocalText463());
			}
			catch (Exception ex4)
			{
				Log.Error(StringTable.LocalText464(), ex4);
				this.LogDebug(StringTable.LocalText465());
			}
			finally
			{
				this.Unsubscribe(this._exporter);
				this.Unsubscribe(syncer);
			}
		}

		/// <summary>
		/// Wraps SyncAccessFlagsCore and logs any error, so a failed flag update never fails the
		/// export that already succeeded.
		/// </summary>
		private void SyncAccessFlags(gartaro.datamart.Процедура_над_должником procedure, Guid manProcId)
		{
			try
			{
				this.SyncAccessFlagsCore(procedure, manProcId);
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.LocalText466(), ex);
			}
		}

		/// <summary>
		/// Pages through the datamart's exposed objects 100 at a time, ordered by ID_Object, and
		/// passes the last ID seen as the start of the next page. Afterwards, a local record with a
		/// false flag that is exposed is turned on, and one with a true flag that is not exposed is
		/// turned off. Example: local {A:false, B:true, C:true} and exposed {A, B} give enable A,
		/// disable C.
		/// </summary>
		private void SyncAccessFlagsCore(gartaro.datamart.Процедура_над_должником procedure, Guid manProcId)
		{
			string lastId = null;
			gartaro.datamart.Имущество_для_экспозиции_digest digest = null;
			Dictionary<Guid, bool> orderFlags = DeptorDebtsBO.GetDMItemsForBiddingIdsAndStatus(manProcId);
			Dictionary<Guid, bool> recordFlags = ItemListBO.GetDMItemsForBiddingIdsAndStatus(manProcId);
			Dictionary<Guid, bool> exposedIds = new Dictionary<Guid, bool>();
			List<Guid> recordsToEnable = new List<Guid>();
			List<Guid> ordersToEnable = new List<Guid>();
			List<Guid> recordsToDisable = new List<Guid>();
			List<Guid> ordersToDisable = new List<Guid>();
			do
			{
				try
				{
					digest = this.DatamartClient.GetExposureAssetDigestsOrderedBy_ID_Object(procedure, lastId, 100);
				}
				catch
				{
					digest = null;
					break;
				}
				if (digest.portion == null)
				{
					break;
				}
				foreach (gartaro.datamart.ОбъектКМ_для_экспозиции_digest item in digest.portion)
				{
					Guid id = new Guid(item.ID_Object);
					if (orderFlags.ContainsKey(id) && !orderFlags[id])
					{
						ordersToEnable.Add(id);
					}
					if (recordFlags.ContainsKey(id) && !recordFlags[id])
					{
						recordsToEnable.Add(id);
					}
					exposedIds.Add(id, true);
				}
				// Paging also stops on a null or empty portion. The next request starts after the
				// last ID of this portion.
				if (digest.portion != null && digest.portion.Count > 0)
				{
					lastId = digest.portion.Last().ID_Object;
				}
			}
			while (digest.portion != null && digest.portion.Count > 0);
			foreach (Guid id in orderFlags.Keys)
			{
				if (!exposedIds.ContainsKey(id) && orderFlags[id])
				{
					ordersToDisable.Add(id);
				}
			}
			foreach (Guid id in recordFlags.Keys)
			{
				if (!exposedIds.ContainsKey(id) && recordFlags[id])
				{
					recordsToDisable.Add(id);
				}
			}
			if (recordsToEnable.Count > 0)
			{
				ItemListBO.UpdateAtDMForBiddingByItemId(recordsToEnable, true);
			}
			if (recordsToDisable.Count > 0)
			{
				ItemListBO.UpdateAtDMForBiddingByItemId(recordsToDisable, false);
			}
			if (ordersToEnable.Count > 0)
			{
				DeptorDebtsBO.UpdateAtDMForBiddingByItemId(ordersToEnable, true);
			}
			if (ordersToDisable.Count > 0)
			{
				DeptorDebtsBO.UpdateAtDMForBiddingByItemId(ordersToDisable, false);
			}
		}

		/// <summary>
		/// The status and response body go to log4net. The exchange log gets only a fixed message.
		/// </summary>
		private void OnDatamartError(gartaro.datamart.Client.Exception ex)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(StringTable.LocalText467());
			stringBuilder.AppendFormat(StringTable.LocalText468(), ex.status);
			stringBuilder.AppendFormat(StringTable.LocalText301(), ex.response_body);
			stringBuilder.Append(StringTable.LocalText122());
			Log.Error(stringBuilder.ToString(), ex);
			this.LogDebug(StringTable.LocalText469());
		}

		/// <summary>
		/// Used for failures during the message download and the bidding export. A 401 gets its own
		/// text and any other status the generic one. A missing response gets a connection message.
		/// </summary>
		private void OnDatamartWebError(WebException ex)
		{
			this.LogWebException(ex, StringTable.LocalText470());
			if (ex.Response != null)
			{
				HttpStatusCode statusCode = ((HttpWebResponse)ex.Response).StatusCode;
				string text = string.Empty;
				if (statusCode == HttpStatusCode.Unauthorized)
				{
					text = StringTable.LocalText471();
				}
				else
				{
					text = StringTable.LocalText472();
				}
				this.LogDebugFormat(StringTable.LocalText473(), text);
				return;
			}
			this.LogDebug(StringTable.LocalText474());
		}

		/// <summary>
		/// Ignores a null exporter. AddIncompleteItemListener is called twice with two delegate
		/// types, so the overload picked depends on each handler's signature.
		/// </summary>
		private void Subscribe(ExposureExporter exporter)
		{
			if (exporter == null)
			{
				return;
			}
			exporter.AddIncompleteItemListener(new Action<string, long>(this.OnFileUploading));
			exporter.AddIncompleteItemListener(new Action<gartaro.datamart.ОбъектКМ_для_экспозиции>(this.OnIncompleteItem));
		}

		private void Subscribe(gartaro.datamart.Обмен_данных_экспозиции_КМ syncer)
		{
			syncer.on_Запрос_объектов_с_витрины += this.OnProgress;
			syncer.on_Получены_объекты_с_витрины += this.OnCountChanged;
			syncer.on_Отправка_информация_об_объектах_на_витрину += this.OnTotalChanged;
			syncer.on_Отправлена_информация_об_объектах_на_витрину += this.OnItemsReady;
			syncer.on_Отправка_документа_на_витрину += this.OnDocumentLoaded;
			syncer.on_Отправлен_документ_на_витрину += this.OnItemSaved;
			syncer.on_Отправка_списка_документов_для_удаления_с_витрины += this.OnDocumentsFound;
			syncer.on_Отправлен_список_документов_для_удаления_с_витрины += this.OnBatchCompleted;
		}

		/// <summary>
		/// Errors while detaching are swallowed, so this call in the finally block of
		/// ExportProcedureProperty can't replace an exception already in flight.
		/// </summary>
		private void Unsubscribe(ExposureExporter exporter)
		{
			try
			{
				if (exporter != null)
				{
					exporter.RemoveIncompleteItemListener(new Action<string, long>(this.OnFileUploading));
					exporter.RemoveIncompleteItemListener(new Action<gartaro.datamart.ОбъектКМ_для_экспозиции>(this.OnIncompleteItem));
				}
			}
			catch
			{
			}
		}

		private void Unsubscribe(gartaro.datamart.Обмен_данных_экспозиции_КМ syncer)
		{
			try
			{
				if (syncer != null)
				{
					syncer.on_Запрос_объектов_с_витрины -= this.OnProgress;
					syncer.on_Получены_объекты_с_витрины -= this.OnCountChanged;
					syncer.on_Отправка_информация_об_объектах_на_витрину -= this.OnTotalChanged;
					syncer.on_Отправлена_информация_об_объектах_на_витрину -= this.OnItemsReady;
					syncer.on_Отправка_документа_на_витрину -= this.OnDocumentLoaded;
					syncer.on_Отправлен_документ_на_витрину -= this.OnItemSaved;
					syncer.on_Отправка_списка_документов_для_удаления_с_витрины -= this.OnDocumentsFound;
					syncer.on_Отправлен_список_документов_для_удаления_с_витрины -= this.OnBatchCompleted;
				}
			}
			catch
			{
			}
		}

		private void OnProgress(int value)
		{
			this.LogInfoFormat(StringTable.LocalText475(), value);
		}

		private void OnCountChanged(int current, int total)
		{
			this.LogInfo(StringTable.LocalText476());
		}

		private void OnTotalChanged(int current, int total)
		{
			this.LogInfo(StringTable.LocalText477());
		}

		/// <summary>
		/// Empty IDs are skipped. The others are parsed as Guids, and a malformed ID throws
		/// FormatException when ApplyAccessFlags enumerates the sequence. Sent objects are marked
		/// on and removed IDs off. The counts logged include entries with empty IDs.
		/// </summary>
		private void OnItemsReady(List<gartaro.datamart.ОбъектКМ_для_экспозиции> objects, List<string> removedIds)
		{
			IEnumerable<Guid> objectIds = objects.Where(o => !string.IsNullOrEmpty(o.ID_Object)).Select(o => new Guid(o.ID_Object));
			this._exporter.ApplyAccessFlags(objectIds, true);
			IEnumerable<Guid> removed = removedIds.Where(id => !string.IsNullOrEmpty(id)).Select(id => new Guid(id));
			this._exporter.ApplyAccessFlags(removed, false);
			this.LogInfo(StringTable.LocalText478());
			this.LogInfoFormat(StringTable.LocalText479(), objects.Count, removedIds.Count);
		}

		private void OnDocumentLoaded(gartaro.datamart.Документ_для_экспозиции_на_загрузку document)
		{
			string fileName = Path.GetFileName(document.filename);
			// The size shown is the length of the document content, formatted by FormatSize.
			int size = document.content.Length;
			this.LogInfo(StringTable.LocalText480());
			this.LogInfoFormat(StringTable.LocalText359(), fileName, this.FormatSize(size));
		}

		private void OnItemSaved()
		{
			this.LogInfo(StringTable.LocalText481());
		}

		/// <summary>
		/// Logs nothing when no exposure object matches the case number. Duplicate messages are
		/// written only once.
		/// </summary>
		private void OnDocumentsFound(string caseNo, List<string> messages)
		{
			gartaro.datamart.ОбъектКМ_для_экспозиции exposureObject = this._exporter.FindExposureObject(this._exporter.GetCaption(), caseNo);
			if (exposureObject != null)
			{
				this.LogInfoFormat(StringTable.LocalText482(), exposureObject.Краткое_наименование);
				foreach (string item in messages.Distinct())
				{
					this.LogInfoFormat(StringTable.LocalText483(), item);
				}
			}
		}

		private void OnBatchCompleted()
		{
			this.LogInfo(StringTable.LocalText484());
		}

		private void OnFileUploading(string fileName, long size)
		{
			this.LogInfo(StringTable.LocalText485());
			string sizeText = this.FormatSize(size);
			this.LogInfoFormat(StringTable.LocalText359(), fileName, sizeText);
		}

		/// <summary>
		/// Collects the names of the missing fields, joined by a separator, and counts them in num.
		/// Example: missing Стадия and ОКАТО gives two names and num 2, so the plural format is
		/// used. A count of 0 or 1 uses the singular format.
		/// </summary>
		private void OnIncompleteItem(gartaro.datamart.ОбъектКМ_для_экспозиции exposureObject)
		{
			int num = 0;
			StringBuilder stringBuilder = new StringBuilder();
			if (string.IsNullOrEmpty(exposureObject.Стадия))
			{
				stringBuilder.Append(StringTable.LocalText486());
				num++;
			}
			if (string.IsNullOrEmpty(exposureObject.Категория))
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.LocalText487());
				}
				stringBuilder.Append(StringTable.LocalText488());
				num++;
			}
			if (exposureObject.КлассификацияЕФРСБ == null || exposureObject.КлассификацияЕФРСБ.Count == 0)
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.LocalText487());
				}
				stringBuilder.Append(StringTable.LocalText489());
				num++;
			}
			if (string.IsNullOrEmpty(exposureObject.ОКАТО))
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.LocalText487());
				}
				stringBuilder.Append(StringTable.LocalText490());
				num++;
			}
			this.LogDebugFormat(StringTable.LocalText491(), exposureObject.Краткое_наименование);
			if (num > 1)
			{
				this.LogDebugFormat(StringTable.LocalText492(), stringBuilder.ToString());
				return;
			}
			this.LogDebugFormat(StringTable.LocalText493(), stringBuilder.ToString());
		}

		/// <summary>
		/// Only procedures whose ProcType equals one of four fixed texts are synchronized. With
		/// none it returns false, which OnDoWork records as Bucket.Secondary. Otherwise it returns
		/// whatever SyncProcedures reports. The handlers are detached in finally.
		/// </summary>
		public bool SendEfrsbMessagesToDatamart()
		{
			ControlPersonSynchronizer synchronizer = new ControlPersonSynchronizer();
			string[] procTypes = new string[4] { StringTable.LocalText494(), StringTable.LocalText495(), StringTable.LocalText496(), StringTable.LocalText497() };
			List<DataTransferProcedureInfo> list = this.Procedures.Where(p => procTypes.Contains(p.ProcType)).ToList();
			bool result;
			if (list.Any())
			{
				try
				{
					synchronizer.InfoMessage += new Action<string>(this.OnSyncInfo);
					synchronizer.ErrorMessage += new Action<string>(this.OnSyncError);
					result = synchronizer.SyncProcedures(list, this._settings.Token);
				}
				finally
				{
					synchronizer.InfoMessage -= new Action<string>(this.OnSyncInfo);
					synchronizer.ErrorMessage -= new Action<string>(this.OnSyncError);
				}
			}
			else
			{
				return false;
			}
			return result;
		}

		private void OnSyncInfo(string message)
		{
			this.LogInfo(message);
		}

		private void OnSyncError(string message)
		{
			this.LogDebug(message);
		}

		private string FormatSize(int size)
		{
			return this.FormatSize((long)size);
		}

		/// <summary>
		/// Picks the largest unit the size reaches and divides by it, cutting off the fraction.
		/// Examples: 1,572,864 bytes shows as 1 in megabytes, 1536 as 1 in kilobytes, and 1023
		/// stays in bytes.
		/// </summary>
		private string FormatSize(long size)
		{
			string result = string.Empty;
			if (size >= 1073741824L)
			{
				result = string.Format(StringTable.LocalText498(), size / 1073741824L);
			}
			else if (size >= 1048576L)
			{
				result = string.Format(StringTable.LocalText499(), size / 1048576L);
			}
			else if (size >= 1024L)
			{
				result = string.Format(StringTable.LocalText500(), size / 1024L);
			}
			else
			{
				result = string.Format(StringTable.LocalText501(), size);
			}
			return result;
		}

		/// <summary>
		/// For each procedure with debt rows, builds a request and submits it only when the debtor
		/// has an OGRN. A WebException or any other exception ends the step for all remaining
		/// procedures and is logged.
		/// </summary>
		private void SendDebtAnalytics()
		{
			try
			{
				DebtAnalyticsService analyticsService = new DebtAnalyticsService();
				App.Clients.AnalyticsClient client = new App.Clients.AnalyticsClient(AppConfig.GetInstance().AnalyticsUrl(), StringTable.LocalText81(), this._settings.Token, null);
				foreach (DataTransferProcedureInfo item in this.Procedures)
				{
					DebtorsDataSet debts = analyticsService.LoadByGuid(item.ManProcID);
					Log.DebugFormat(StringTable.LocalText502(), item.ManProcID);
					Log.DebugFormat(StringTable.LocalText503(), Enumerable.Count(debts.Debtors));
					if (debts.Debtors.Rows.Count > 0)
					{
						Interop.Mimelio.DebtorAnalytics.Model.DebitorAnalyticsRequest request = this.BuildAnalyticsRequest(debts, item.DebtorInfo);
						if (request != null)
						{
							if (request.Debtor != null && !string.IsNullOrEmpty(request.Debtor.Ogrn))
							{
								client.SubmitDebtAnalytics(request);
								this.LogInfo(string.Format(StringTable.LocalText504(), item.DebtorInfo.ShortName));
							}
							else
							{
								this.LogInfo(string.Format(StringTable.LocalText505(), item.DebtorInfo.ShortName));
							}
						}
						else
						{
							this.LogDebug(string.Format(StringTable.LocalText506(), item.DebtorInfo.ShortName));
						}
					}
				}
			}
			catch (WebException ex)
			{
				this.LogDebug(StringTable.LocalText507());
				if (ex.Response != null)
				{
					HttpWebResponse httpWebResponse = (HttpWebResponse)ex.Response;
					Log.ErrorFormat(StringTable.LocalText508(), httpWebResponse.ResponseUri, (int)httpWebResponse.StatusCode);
				}
				else
				{
					Log.Error(StringTable.LocalText509());
				}
			}
			catch (Exception ex2)
			{
				this.LogDebug(StringTable.LocalText507());
				Log.Error(StringTable.LocalText507(), ex2);
			}
		}

		/// <summary>
		/// Each debt row becomes one entry keyed by its RecordId. The Debitor fields are filled
		/// from the row's Notes, Address and Code columns. A duplicate RecordId makes
		/// Dictionary.Add throw. That is caught here and gives null, which the caller logs as a
		/// debug line.
		/// </summary>
		private Interop.Mimelio.DebtorAnalytics.Model.DebitorAnalyticsRequest BuildAnalyticsRequest(DebtorsDataSet analytics, OBVEVO.Domain.Debtor.DebtorInfo debtor)
		{
			try
			{
				Interop.Mimelio.DebtorAnalytics.Model.DebitorAnalyticsRequest debitorAnalyticsRequest = new Interop.Mimelio.DebtorAnalytics.Model.DebitorAnalyticsRequest
				{
					Debtor = new Interop.Mimelio.DebtorAnalytics.Model.Debtor
					{
						FullName = debtor.FullName,
						Inn = debtor.INN,
						Ogrn = debtor.OGRN,
						Snils = debtor.SNILS
					},
					DebtList = new Dictionary<Guid, Interop.Mimelio.DebtorAnalytics.Model.DebtData>()
				};
				foreach (DebtorsDataSet.DebtorsRow item in analytics.Debtors)
				{
					debitorAnalyticsRequest.DebtList.Add(item.RecordId, new Interop.Mimelio.DebtorAnalytics.Model.DebtData
					{
						DateOfCreation = item.IsCreatedDateNull() ? StringTable.LocalText81() : item.CreatedDate.ToString(StringTable.LocalText510()),
						Debitor = new Interop.Mimelio.DebtorAnalytics.Model.Debitor
						{
							Inn = item.Notes,
							Ogrn = item.Address,
							Snils = StringTable.LocalText81(),
							Title = item.Code
						},
						RestAmount = CalculateRestAmount(item).ToString(),
						StartAmount = item.IsBalanceNull() ? StringTable.LocalText511() : item.Balance.ToString()
					});
				}
				return debitorAnalyticsRequest;
			}
			catch (Exception ex)
			{
				Log.ErrorFormat(StringTable.LocalText512(), ex.Message);
			}
			return null;
		}

		/// <summary>
		/// Null columns count as zero. Example: balance 1000, fee 50, interest 20, principal 300
		/// gives 630.
		/// </summary>
		private static double CalculateRestAmount(DebtorsDataSet.DebtorsRow item)
		{
			try
			{
				double balance = item.IsBalanceNull() ? 0d : item.Balance;
				double fee = item.IsFeeNull() ? 0d : item.Fee;
				double interest = item.IsInterestNull() ? 0d : item.Interest;
				double principal = item.IsPrincipalNull() ? 0d : item.Principal;
				return balance - fee - interest - principal;
			}
			catch (Exception ex)
			{
				Log.ErrorFormat(StringTable.LocalText513(), ex.Message);
			}
			return 0d;
		}

		/// <summary>
		/// Passes the local row count plus one to GetAllDebtAnalytics. Each row changed by the
		/// returned data is logged by its Code, and a null result is logged as an info message.
		/// </summary>
		private void ReceiveDebtAnalytics()
		{
			try
			{
				DebtAnalyticsService analyticsService = new DebtAnalyticsService();
				int num = analyticsService.GetCount();
				App.Clients.AnalyticsClient client = new App.Clients.AnalyticsClient(AppConfig.GetInstance().AnalyticsUrl(), StringTable.LocalText81(), this._settings.Token, null);
				Dictionary<Guid, Interop.Mimelio.DebtorAnalytics.Model.DebtAnalyticData> analytics = client.GetAllDebtAnalytics(num + 1);
				if (analytics != null)
				{
					foreach (DebtorsDataSet.DebtorsRow item in analyticsService.UpdateMimelioData(analytics))
					{
						this.LogInfo(string.Format(StringTable.LocalText514(), item.Code));
					}
				}
				else
				{
					this.LogInfo(StringTable.LocalText515());
				}
			}
			catch (WebException ex)
			{
				this.LogDebug(StringTable.LocalText516());
				if (ex.Response != null)
				{
					HttpWebResponse httpWebResponse = (HttpWebResponse)ex.Response;
					Log.ErrorFormat(StringTable.LocalText517(), httpWebResponse.ResponseUri, (int)httpWebResponse.StatusCode);
				}
				else
				{
					Log.Error(StringTable.LocalText518());
				}
			}
			catch (Exception ex2)
			{
				this.LogDebug(StringTable.LocalText516());
				Log.ErrorFormat(StringTable.LocalText519(), ex2.Message);
			}
		}

		/// <summary>
		/// WaitAny with one handle and no timeout blocks until the worker has started or StartSync
		/// has failed, and then returns 0. If called before any StartSync, it blocks until a run
		/// signals.
		/// </summary>
		public void RequestCancel()
		{
			if (WaitHandle.WaitAny(new WaitHandle[1] { this._workerStarted }) == 0)
			{
				this._cancelRequested = true;
				this.LogDebug(StringTable.LocalText520());
			}
		}

		/// <summary>
		/// The event is reset before anything else, so a cancel can't slip in between runs. If
		/// PrepareLog throws, the event is set before rethrowing, so a RequestCancel that is
		/// waiting is released.
		/// </summary>
		public void StartSync()
		{
			this._workerStarted.Reset();
			this._cancelRequested = false;
			this._loadedMessagesCount = 0;
			this._importedAppointmentsCount = 0;
			this._postedEntriesCount = 0;
			try
			{
				this.PrepareLog();
			}
			catch
			{
				this._workerStarted.Set();
				throw;
			}
			this._worker = new BackgroundWorker();
			this._worker.DoWork += new DoWorkEventHandler(this.OnDoWork);
			this._worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.OnWorkCompleted);
			this._worker.RunWorkerAsync();
		}

		/// <summary>
		/// Requires the user to exist. The log file name defaults to one built from the current
		/// time and the user's login. The exchange-log row stores the path as given, which may be
		/// relative, and is inserted before the path is resolved against the logs folder. The
		/// finish time of every procedure and of the user is stamped at the start. The file is
		/// opened for overwrite as UTF-8.
		/// </summary>
		private void PrepareLog()
		{
			DateTime specifiedDateTime = DateTime.Now;
			UserDS users = UserBO.GetById(this._settings.UserId);
			if (users.User.Count == 0)
			{
				throw new ArgumentException(StringTable.LocalText521());
			}
			string logFilePath = this._settings.LogFilePath;
			string userLogFolder;
			if (string.IsNullOrEmpty(logFilePath))
			{
				userLogFolder = string.Empty;
				if (!users.User[0].IsloginNull())
				{
					userLogFolder = users.User[0].login;
				}
				logFilePath = this.BuildLogFileName(specifiedDateTime, userLogFolder);
			}
			this._exchangeLogId = this.CreateExchangeLog(specifiedDateTime, logFilePath);
			if (!Path.IsPathRooted(logFilePath))
			{
				logFilePath = Path.Combine(FileStorageBO.GetDataTransferLogsPath(), logFilePath);
			}
			string directoryName = Path.GetDirectoryName(logFilePath);
			if (!Directory.Exists(directoryName))
			{
				Directory.CreateDirectory(directoryName);
			}
			foreach (DataTransferProcedureInfo item in this.Procedures)
			{
				DataExchangeBO.UpdateDataExchangeFinishTime(specifiedDateTime, item.ManProcID);
			}
			users.User[0].data_exchange_finish = specifiedDateTime;
			UserBO.Update(users, null);
			try
			{
				this._logWriter = new StreamWriter(logFilePath, false, Encoding.UTF8);
			}
			catch (IOException ex)
			{
				Log.Error(ex.Message, ex);
				if (this._logWriter != null)
				{
					this._logWriter.Dispose();
				}
				this._logWriter = null;
				throw;
			}
		}

		/// <summary>
		/// BackgroundWorker raises this on the synchronization context that was current when
		/// RunWorkerAsync was called. The log is closed first, so later messages reach only the
		/// events. Database errors while closing the run are logged and do not stop Completed from
		/// being raised.
		/// </summary>
		private void OnWorkCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			this._worker.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(this.OnWorkCompleted);
			if (this._logWriter != null)
			{
				this._logWriter.Dispose();
			}
			this._logWriter = null;
			string message = this.BuildSummary();
			DateTime expirationDateTime = DateTime.Now;
			try
			{
				this.CompleteExchangeLog(expirationDateTime, message);
				foreach (DataTransferProcedureInfo item in this.Procedures)
				{
					DataExchangeBO.UpdateDataExchangeFinishTime(expirationDateTime, item.ManProcID);
				}
				UserDS users = UserBO.GetById(this._settings.UserId);
				if (users.User.Count > 0)
				{
					users.User[0].data_exchange_finish = expirationDateTime;
					UserBO.Update(users, null);
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.LocalText522(), ex);
			}
			Bucket state = Bucket.Tertiary;
			// A cancelled run is reported as Primary without reading e.Result, since
			// BackgroundWorker throws when Result is read after a cancel.
			if (e.Cancelled)
			{
				state = Bucket.Primary;
			}
			else
			{
				try
				{
					state = (Bucket)e.Result;
				}
				catch (InvalidCastException)
				{
					state = Bucket.Tertiary;
				}
			}
			this.Completed?.Invoke(state);
		}

		private void OnCancelled()
		{
			this.LogDebug(StringTable.LocalText523());
		}

		/// <summary>
		/// Nullable columns are copied only when set. The password is decrypted only when it is
		/// non-empty. A missing manager row throws ArgumentException.
		/// </summary>
		private DataTransferManagerInfo LoadManager(Guid managerId)
		{
			ManagerDS managers = ManagerBO.GetById(managerId);
			if (managers.Manager.Count == 0)
			{
				throw new ArgumentException(StringTable.LocalText524());
			}
			ManagerDS.ManagerRow manager = managers.Manager[0];
			DataTransferManagerInfo dataTransferManagerInfo = new DataTransferManagerInfo();
			dataTransferManagerInfo.Id = managerId;
			if (!manager.IsfirstnameNull())
			{
				dataTransferManagerInfo.FirstName = manager.firstname;
			}
			if (!manager.IslastnameNull())
			{
				dataTransferManagerInfo.LastName = manager.lastname;
			}
			if (!manager.IsmiddlenameNull())
			{
				dataTransferManagerInfo.MiddleName = manager.middlename;
			}
			if (!manager.Iselrolor_regnumNull())
			{
				dataTransferManagerInfo.ElrolorRegNum = manager.elrolor_regnum;
			}
			if (!manager.Isrsit_loginNull())
			{
				dataTransferManagerInfo.RsitLogin = manager.rsit_login;
			}
			if (!manager.Isrsit_passwordNull())
			{
				string rsitPassword = manager.rsit_password;
				if (!string.IsNullOrEmpty(rsitPassword))
				{
					dataTransferManagerInfo.RsitPassword = CommonHelpers.DecryptText(rsitPassword);
				}
			}
			dataTransferManagerInfo.AllowDatamartOffert = manager.is_accept_data_mart;
			dataTransferManagerInfo.Inn = !manager.IsinnNull() ? manager.inn : string.Empty;
			return dataTransferManagerInfo;
		}

		/// <summary>
		/// The length allowed for a debtor's name in a folder path is 247 minus 100 minus the
		/// length of the active folder path. For example, a 40-character folder path leaves 107.
		/// That limit must be more than 3 or loading throws. Any procedure that throws while
		/// loading, for instance through a missing debtor name, is logged and left out of
		/// Procedures.
		/// </summary>
		private void LoadProcedures(List<DataTransferProcedureInfoShort> procedures)
		{
			this.Procedures = new List<DataTransferProcedureInfo>();
			int num = 247;
			int num2 = 100;
			int num3 = 3;
			int num4 = num - num2 - AppConfig.GetInstance().ActiveFolder().Length;
			if (num4 <= num3)
			{
				throw new Exception(StringTable.LocalText525());
			}
			string text = FileStorageBO.GetManagerFolderName(this._settings.ManagerId, (IDbTransaction)null);
			text = Path.Combine(AppConfig.GetInstance().ActiveFolder(), text);
			// A relative data folder is resolved against the folder of the running assembly.
			if (!Path.IsPathRooted(text))
			{
				text = Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), text);
			}
			foreach (DataTransferProcedureInfoShort procedure in procedures)
			{
				DataTransferProcedureInfo dataTransferProcedureInfo = new DataTransferProcedureInfo();
				try
				{
					dataTransferProcedureInfo.ManProcID = procedure.ManProcID;
					dataTransferProcedureInfo.AllowCTB = procedure.AllowCTB;
					dataTransferProcedureInfo.AllowSendKmToDatamart = procedure.AllowSendKmToDatamart;
					dataTransferProcedureInfo.AllowSendRegistryToDatamart = procedure.AllowSendRegistryToDatamart;
					dataTransferProcedureInfo.AllowSendReportToDatamart = procedure.AllowSendReportToDatamart;
					dataTransferProcedureInfo.AllowSendRttToDatamart = procedure.AllowSendRttToDatamart;
					dataTransferProcedureInfo.IsDeptorPayer = procedure.IsDeptorPayer;
					dataTransferProcedureInfo.SendKmForBidding = procedure.SendKmForBidding;
					ManagerProcedureDS procedureData = ManagerProcedureBO.GetByManProcId(procedure.ManProcID);
					ManagerProcedureDS.ManagerProcedureRow procedureRow;
					if (procedureData.ManagerProcedure.Count > 0)
					{
						procedureRow = procedureData.ManagerProcedure[0];
						if (!procedureRow.Isverdict_def_idNull())
						{
							dataTransferProcedureInfo.CaseNo = procedureRow.verdict_def_id;
						}
						dataTransferProcedureInfo.DebtorInfo = this.LoadDebtorInfo(procedureData);
						this.FillProcedureType(procedureData, dataTransferProcedureInfo);
					}
					// Throws when the procedure row or the debtor name is missing. The catch below
					// then drops the procedure.
					int length = dataTransferProcedureInfo.DebtorInfo.ShortName.Length;
					string value = string.Empty;
					if (length <= num4)
					{
						value = dataTransferProcedureInfo.DebtorInfo.ShortName;
					}
					else
					{
						value = dataTransferProcedureInfo.DebtorInfo.ShortName.Substring(0, num4);
					}
					value = CommonHelpers.SanitizeFileName(value);
					value = value.Replace(StringTable.LocalText526(), StringTable.LocalText81()).Replace(StringTable.LocalText527(), StringTable.LocalText81());
					// The folder name combines the shortened, sanitized debtor name with the
					// procedure type.
					string item = string.Format(StringTable.LocalText136(), value, dataTransferProcedureInfo.ProcType);
					dataTransferProcedureInfo.DebtorFolder = Path.Combine(text, item);
					this.Procedures.Add(dataTransferProcedureInfo);
				}
				catch (Exception ex)
				{
					string arg = string.Empty;
					if (dataTransferProcedureInfo != null && dataTransferProcedureInfo.DebtorInfo != null && !string.IsNullOrEmpty(dataTransferProcedureInfo.DebtorInfo.ShortName))
					{
						arg = dataTransferProcedureInfo.DebtorInfo.ShortName;
					}
					Log.ErrorFormat(StringTable.LocalText528(), arg, ex.Message);
				}
			}
			this.ApplyDatamartPermissions();
		}

		/// <summary>
		/// When the manager has not accepted, every procedure loses its four datamart flags and
		/// AllowCTB. The filters in OnDoWork and UploadToDatamart then find nothing to send.
		/// </summary>
		private void ApplyDatamartPermissions()
		{
			foreach (DataTransferProcedureInfo item in this.Procedures)
			{
				if (!this._manager.AllowDatamartOffert)
				{
					item.AllowSendKmToDatamart = false;
					item.AllowSendRegistryToDatamart = false;
					item.AllowSendReportToDatamart = false;
					item.AllowSendRttToDatamart = false;
					item.AllowCTB = false;
				}
			}
		}

		/// <summary>
		/// Returns an empty DebtorInfo when the debtor row is missing. Its ID is Guid.Empty and its
		/// names are null.
		/// </summary>
		private OBVEVO.Domain.Debtor.DebtorInfo LoadDebtorInfo(ManagerProcedureDS procedureData)
		{
			DeptorDS debtors = DataExchangeDeptorBO.GetById(procedureData.ManagerProcedure[0].deptor_id);
			OBVEVO.Domain.Debtor.DebtorInfo debtorInfo = new OBVEVO.Domain.Debtor.DebtorInfo();
			if (debtors.Deptor.Count > 0)
			{
				DeptorDS.DeptorRow debtor = debtors.Deptor[0];
				debtorInfo.ID = debtor.deptor_id;
				if (!debtor.IsogrnNull())
				{
					debtorInfo.OGRN = debtor.ogrn;
				}
				if (!debtor.IsinnNull())
				{
					debtorInfo.INN = debtor.inn;
				}
				if (!debtor.IsfullnameNull())
				{
					debtorInfo.FullName = debtor.fullname;
				}
				if (!debtor.IssnilsNull())
				{
					debtorInfo.SNILS = debtor.snils;
				}
				if (!debtor.IsnameNull())
				{
					debtorInfo.ShortName = debtor.name;
				}
			}
			return debtorInfo;
		}

		/// <summary>
		/// The new row has a start date but no finish date and no description. is_started_by_timer
		/// comes from _settings.IsAutomatic, not from the IsAutomatic property.
		/// </summary>
		private Guid CreateExchangeLog(DateTime specifiedDateTime, string logFilePath)
		{
			if (UserBO.GetById(this._settings.UserId).User.Count == 0)
			{
				throw new ArgumentException(StringTable.LocalText529());
			}
			DataExchangeLogDS exchangeLog = new DataExchangeLogDS();
			DataExchangeLogDS.DataExchangeLogRow row = exchangeLog.DataExchangeLog.NewDataExchangeLogRow();
			row.data_exchange_log_id = Guid.NewGuid();
			row.SetdescriptionNull();
			row.filepath = logFilePath;
			row.Setfinish_dateNull();
			row.start_date = specifiedDateTime;
			row.user_id = this._settings.UserId;
			row.is_started_by_timer = this._settings.IsAutomatic;
			exchangeLog.DataExchangeLog.AddDataExchangeLogRow(row);
			DataExchangeLogBO.Insert(exchangeLog, null);
			return row.data_exchange_log_id;
		}

		/// <summary>
		/// Throws ArgumentException when the row from PrepareLog can't be found. OnWorkCompleted
		/// catches that and logs it.
		/// </summary>
		private void CompleteExchangeLog(DateTime specifiedDateTime, string result)
		{
			DataExchangeLogDS exchangeLog = DataExchangeLogBO.GetById(this._exchangeLogId);
			if (exchangeLog.DataExchangeLog.Count == 0)
			{
				throw new ArgumentException(StringTable.LocalText530());
			}
			exchangeLog.DataExchangeLog[0].description = result;
			exchangeLog.DataExchangeLog[0].finish_date = specifiedDateTime;
			DataExchangeLogBO.Update(exchangeLog);
		}

		/// <summary>
		/// Formats the date and the time separately and combines them with the user's login into a
		/// relative file name.
		/// </summary>
		private string BuildLogFileName(DateTime specifiedDateTime, string userLogFolder)
		{
			string text = specifiedDateTime.ToString(StringTable.LocalText510());
			string text2 = specifiedDateTime.ToString(StringTable.LocalText531());
			return string.Format(StringTable.LocalText532(), text, text2, userLogFolder);
		}

		/// <summary>
		/// Leaves ProcedureId and ProcType unset when the procedure or its type row is missing.
		/// </summary>
		private void FillProcedureType(ManagerProcedureDS procedureData, DataTransferProcedureInfo procInfo)
		{
			if (procedureData.ManagerProcedure.Count > 0)
			{
				ProcedureDS procedureTypes = ProcedureBO.GetById(procedureData.ManagerProcedure[0].procedure_id, (IDbTransaction)null, (IDbConnection)null);
				if (procedureTypes.Procedure.Count > 0)
				{
					procInfo.ProcedureId = procedureTypes.Procedure[0].procedure_id;
					procInfo.ProcType = procedureTypes.Procedure[0].shortname;
				}
			}
		}

		/// <summary>
		/// Joins only the non-zero counters with a separator, and each gets the word form that fits
		/// its count. Example: 12 messages and 3 entries give two parts, and the appointments part
		/// is left out. With all three counters at zero, a fixed text is returned.
		/// </summary>
		private string BuildSummary()
		{
			StringBuilder stringBuilder = new StringBuilder();
			if (this._loadedMessagesCount > 0)
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.LocalText487());
				}
				stringBuilder.AppendFormat(StringTable.LocalText533(), this._loadedMessagesCount);
			}
			if (this._importedAppointmentsCount > 0)
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.LocalText487());
				}
				string text = StringUtils.GetWordEnding(this._importedAppointmentsCount, StringTable.LocalText534(), StringTable.LocalText535(), StringTable.LocalText536());
				stringBuilder.AppendFormat(StringTable.LocalText537(), this._importedAppointmentsCount, text);
			}
			if (this._postedEntriesCount > 0)
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.LocalText487());
				}
				string text2 = StringUtils.GetWordEnding(this._postedEntriesCount, StringTable.LocalText81(), StringTable.LocalText538(), StringTable.LocalText539());
				stringBuilder.AppendFormat(StringTable.LocalText540(), this._postedEntriesCount, text2);
			}
			if (stringBuilder.Length > 0)
			{
				stringBuilder.Append(StringTable.LocalText122());
				return stringBuilder.ToString();
			}
			return StringTable.LocalText541();
		}

		/// <summary>
		/// Marks each publish date as UTC without shifting it. Any failure is logged and rethrown
		/// wrapped in a new Exception.
		/// </summary>
		private List<GARTARO.Domain.CourtDocInfo> LoadCourtDocuments(Guid procedureId)
		{
			try
			{
				List<GARTARO.Domain.CourtDocInfo> list = CourtDocumentsBO.GetCourtDocList(procedureId, true);
				foreach (GARTARO.Domain.CourtDocInfo item in list)
				{
					DateTime publishDate = item.PublishDate;
					publishDate = this.SpecifyKindAsUTC(publishDate, DateTimeKind.Utc);
					item.PublishDate = publishDate;
				}
				return list;
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.LocalText542(), ex);
				throw new Exception(StringTable.LocalText543(), ex);
			}
		}

		/// <summary>
		/// Builds a new value from the same date and time parts, marked as UTC, without converting
		/// it. Sub-second parts are dropped, so 10:15:30.750 local becomes 10:15:30 UTC.
		/// </summary>
		private DateTime SpecifyKindAsUTC(DateTime dt, DateTimeKind kind = DateTimeKind.Utc)
		{
			DateTime result = dt;
			return new DateTime(result.Year, result.Month, result.Day, result.Hour, result.Minute, result.Second, DateTimeKind.Utc);
		}

		#endregion

		#region Private declarations

		/// <summary>
		/// The application's log4net logger. Messages written to it go to the application log, not
		/// to the exchange log file or the events.
		/// </summary>
		private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(ExchangeManager));

		#endregion
	}
}
