/*
 * Bridges a web page to the bank packet request form's controller, and the class is COM-visible so
 * the page script can call it. GetContent collects the request info, caches its debtor and manager
 * procedure in inherited fields, and returns it as JSON. Slow operations return a new Guid at once
 * and do their work on the thread pool, with any dialogs marshalled to the UI thread through
 * View.Invoke. When the work ends, they report back by calling window.externalObj.success or
 * window.externalObj.fail with that id. The spouse and debtor update methods are fire-and-forget
 * and only log failures.
 */
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Forms.Interfaces;
using Newtonsoft.Json;
using log4net;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.PacketRequest.Forms
{
	[ComVisible(true)]
	public class BankPacketRequestExternal : PacketRequestBaseExternal, IBankPacketRequestExternal
	{
		/// <summary>
		/// Supplies the BankPacketRequestInfo that GetContent serializes.
		/// </summary>
		private readonly IPacketRequestContentCollector<BankPacketRequestInfo> _contentCollector;

		/// <summary>
		/// Keeps the bank-specific controller interface; the same instance is also handed to the
		/// base class.
		/// </summary>
		private readonly IBankPacketRequestController _controller;

		private readonly ILog _log = LogManager.GetLogger(typeof(BankPacketRequestExternal));

		public BankPacketRequestExternal(IBankPacketRequestController controller, IPacketRequestContentCollector<BankPacketRequestInfo> contentCollector) : base(controller)
		{
			_contentCollector = contentCollector;
			_controller = controller;
		}

		public override string GetContent()
		{
			BankPacketRequestInfo content = _contentCollector.GetPacketRequestInfo();
			// Stores the freshly collected debtor and manager procedure in inherited fields, so
			// they match the content just returned.
			_debtorInfo = content.Debtor;
			_managerProcedureInfo = content.ManagerProcedure;
			return JsonConvert.SerializeObject(content, _jsonSerializerSettings);
		}

		public override void LogError(string message)
		{
			_log.Error(message);
		}

		public override void LogDebug(string message)
		{
			_log.Debug(message);
		}

		public override void LogInfo(string message)
		{
			_log.Info(message);
		}

		public string EditSpouse(string spouseId)
		{
			// The form stays disabled until the continuation calls EnableForm, whether the edit
			// succeeded or faulted.
			DisableForm();
			Guid taskID = Guid.NewGuid();
			Task<string> any = Task.Run(() =>
			{
				// View.Invoke runs the spouse editor on the UI thread and blocks this pool thread
				// until it returns.
				object info = View.Invoke(new Func<SpouseInfo>(() => _controller.EditSpouse(spouseId)));
				return JsonConvert.SerializeObject(info);
			});
			any.ContinueWith(delegate(Task<string> t)
			{
				EnableForm();
				if (t.IsFaulted)
				{
					View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
				}
				else
				{
					// Doubles each backslash before passing the JSON to the page script, so a JSON
					// escape such as \n arrives as \\n.
					View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result.Replace("\\", "\\\\"));
				}
			});
			// Returns before the edit finishes, so the page must match the later success or fail
			// callback by this id.
			return taskID.ToString();
		}

		public void UpdateSpouseAddress(string spouseId, string addressJSON)
		{
			// Deserialization happens inside the task, so malformed JSON only produces a log entry
			// and the caller gets no signal.
			Task.Run(delegate
			{
				AddressModel address = JsonConvert.DeserializeObject<AddressModel>(addressJSON);
				_controller.UpdateSpouseAddress(spouseId, address);
			}).ContinueWith(delegate(Task t)
			{
				if (t.IsFaulted)
				{
					_log.Error("Произошла ошибка при обновлении данных адреса супруга. ", t.Exception);
				}
			});
		}

		public void UpdateSpousePassport(string spouseId, string passportJSON)
		{
			Task.Run(delegate
			{
				PassportInfo passport = JsonConvert.DeserializeObject<PassportInfo>(passportJSON);
				_controller.UpdateSpousePassport(spouseId, passport);
			}).ContinueWith(delegate(Task t)
			{
				if (t.IsFaulted)
				{
					_log.Error("Произошла ошибка при обновлении паспортных данных супруга. ", t.Exception);
				}
			});
		}

		public void UpdateSpouseDeathInfo(string spouseId, string spouseInfoJSON)
		{
			Task.Run(delegate
			{
				SpouseInfo deathInfo = JsonConvert.DeserializeObject<SpouseInfo>(spouseInfoJSON);
				_controller.UpdateSpouseDeathInfo(spouseId, deathInfo);
			}).ContinueWith(delegate(Task t)
			{
				if (t.IsFaulted)
				{
					_log.Error("Произошла ошибка при обновлении данных о смерти супруга. ", t.Exception);
				}
			});
		}

		/// <summary>
		/// The empty check and deserialization run synchronously, so bad input throws to the
		/// caller; only the controller call runs in the background.
		/// </summary>
		public void UpdateDebtor(string debtorJSON)
		{
			if (string.IsNullOrEmpty(debtorJSON))
			{
				throw new ArgumentNullException("debtorJSON");
			}
			DebtorInfo info = JsonConvert.DeserializeObject<DebtorInfo>(debtorJSON);
			// A new id is generated on each call.
			Guid taskID = Guid.NewGuid();
			Task any = Task.Run(delegate
			{
				_controller.UpdateDebtor(info);
			});
			any.ContinueWith(delegate(Task t)
			{
				if (t.IsFaulted)
				{
					_log.Error("Ошибка при сохранении свойств должника общем ПГЗ по должнику и супругам: ", t.Exception);
				}
			});
		}

		public override string GetSubdivisionByQuery(string query, string code = null)
		{
			// Runs synchronously on the calling thread and returns the controller's result as
			// JSON.
			return JsonConvert.SerializeObject(_controller.GetSubdivisionByQuery(query, code));
		}

		public override string OpenPacketRequestKindForm()
		{
			Guid taskID = Guid.NewGuid();
			Task<PacketRequestKind> any = Task.Run(delegate
			{
				// Opens the kind chooser on the UI thread with Bank as the current kind; Invoke
				// returns object, hence the cast.
				object kind = View.Invoke(new Func<PacketRequestKind>(() => _controller.OpenPacketRequestKindForm(PacketRequestKind.Bank)));
				return (PacketRequestKind)kind;
			});
			any.ContinueWith(delegate(Task<PacketRequestKind> t)
			{
				if (t.IsFaulted)
				{
					View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
					_log.Error("Что-то пошло не так при выборе типа запросов. ", t.Exception);
				}
				else
				{
					// When the user picks a kind other than Bank, a new external object for that
					// kind is built and swapped into the view on the UI thread. Success is
					// reported in both cases.
					if (t.Result != PacketRequestKind.Bank)
					{
						View.Invoke(new Action(delegate
						{
							IPacketRequestExternal external = BuildNewExternal(t.Result);
							View.PacketRequestKind = t.Result;
							View.ChangeExternal(external);
						}));
					}
					View.InvokeScript("window.externalObj.success", taskID.ToString());
				}
			});
			return taskID.ToString();
		}

		public string FindBankFromDb(string query)
		{
			Guid taskID = Guid.NewGuid();
			Task<string> any = Task.Run(delegate
			{
				var banks = _controller.FindBankFromDb(query);
				return JsonConvert.SerializeObject(banks);
			});
			any.ContinueWith(delegate(Task<string> t)
			{
				if (t.IsFaulted)
				{
					View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
					// The search query is included in the log so a failed lookup can be
					// reproduced.
					_log.Error("Произошла ошибка при поиске банка в БД. Поисковая строка: " + query, t.Exception);
				}
				else
				{
					View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result.Replace("\\", "\\\\"));
				}
			});
			return taskID.ToString();
		}

		public string FindBankFromRbnk(string query)
		{
			Guid taskID = Guid.NewGuid();
			Task<string> any = Task.Run(delegate
			{
				// Same callback pattern as FindBankFromDb, but the query goes to the RBNK service
				// instead of the database.
				var banks = _controller.FindBankFromRbnk(query);
				return JsonConvert.SerializeObject(banks);
			});
			any.ContinueWith(delegate(Task<string> t)
			{
				if (t.IsFaulted)
				{
					View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
					_log.Error("Произошла ошибка при поиске банка в сервисе РБНК. Поисковая строка: " + query, t.Exception);
				}
				else
				{
					View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result.Replace("\\", "\\\\"));
				}
			});
			return taskID.ToString();
		}
	}
}
