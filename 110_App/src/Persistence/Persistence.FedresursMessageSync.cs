/*
 * Pulls procedure messages for a set of debtors from the EFRSB service, keeps only those published
 * by the given manager, and stores them through FedresursMessageStore on the shared connection.
 * SyncDebtors loads the debtor rows and the manager's record key, then turns each row into a
 * request that carries the last revision already known. It fetches batches repeatedly, raising
 * each request's revision floor so the next call asks only for newer messages. Progress and
 * failures are reported through events rather than thrown, and the method returns how many records
 * were saved.
 */
using System;
using System.Net;
using System.Collections.Generic;
using OBVEVO.Domain;
using log4net;
using Interop.Mimelio.efrsb;
using OBVEVO.Domain.Efrsb;
using System.Data;
using System.Linq;
using AmaCore;
using App.Clients;
using App.DocumentScanning;
using App.Resources;
using Bankruptcy.Core;

namespace Persistence
{
	public class FedresursMessageSync
	{
		public event Action<Exception> ProcessError;

		public event Action<Exception> UpdateDbError;

		public event Action<Exception> UnexpectedFailed;

		public event Action<WebException> RequestError;

		public event Action<int> FoundOuterMessagesEvent;

		public event Action<int> BatchStarted;

		public event Action UpdateDbEvent;

		public event Action ProcessFinishedEvent;

		public event Action<int, string> DebtorProcessed;

		private static ILog log = LogManager.GetLogger(typeof(FedresursMessageSync));

		private readonly IDbConnection _connection;

		public FedresursMessageSync(IDbConnection connection)
		{
			_connection = connection;
		}

		/// <summary>
		/// Wraps the single id in an array and discards the saved count.
		/// </summary>
		public void SyncDebtor(Guid id, Guid managerId, string token)
		{
			Guid[] ids = new Guid[1] { id };
			SyncDebtors((IEnumerable<Guid>)ids, managerId, token);
		}

		public int SyncDebtors(IEnumerable<Guid> ids, Guid managerId, string token)
		{
			EfrsbClient client = new EfrsbClient();
			client.Token = token;
			// BaseUrl is set through the type rather than the instance, so this value applies
			// beyond this client.
			EfrsbClient.BaseUrl = AppConfig.Current().EfrsbServiceUrl;
			int num = 0;
			int num2 = 100;
			FedresursMessageStore store = new FedresursMessageStore(_connection);
			DebtorQueryResult debtors = null;
			string text = string.Empty;
			List<Запрос_сообщений_по_должнику> list = null;
			// A DataMappingException while loading debtors, reading the record key or building
			// requests returns 0 after raising ProcessError. ProcessFinishedEvent is not raised on
			// this path.
			try
			{
				debtors = store.LoadByIds(ids);
				text = store.FindRecordKey(managerId);
				list = BuildRequests(debtors);
			}
			catch (DataMappingException e)
			{
				log.Error(StringTable.LoadDebtorsError(), e);
				this.ProcessError?.Invoke(e);
				return 0;
			}
			try
			{
				// Seeded with the batch size so the loop runs at least once. It repeats only while
				// a round returns exactly 100 messages across all debtors: 100 starts another
				// round, while 37 ends the loop.
				int num3 = num2;
				this.FoundOuterMessagesEvent?.Invoke(list.Count);
				while (num3 == num2)
				{
					this.BatchStarted?.Invoke(num2);
					Dictionary<string, List<ProcedurePlainMessage>> dictionary = null;
					dictionary = client.GetProcedureMessages(list, 100);
					this.UpdateDbEvent?.Invoke();
					num3 = dictionary.Sum((KeyValuePair<string, List<ProcedurePlainMessage>> kvp) => kvp.Value.Count);
					foreach (Запрос_сообщений_по_должнику item in list)
					{
						int num5 = -1;
						List<ProcedurePlainMessage> value = null;
						dictionary.TryGetValue(item.id, out value);
						List<FedresursMessageRecord> list2 = new List<FedresursMessageRecord>();
						if (value != null)
						{
							// Moving the floor to the highest revision received makes the next
							// round request only newer messages. Debtors with no messages keep
							// their previous floor.
							num5 = value.Max((ProcedurePlainMessage m) => m.Revision);
							item.revision_greater_than = num5;
							list2 = BuildRecords(new Guid(item.id), value, text);
						}
						// SaveMessages yields 0 on a store failure, so that debtor adds nothing to
						// the total and the loop moves on.
						if (list2.Count > 0)
						{
							int num6 = SaveMessages(store, list2);
							num += num6;
							if (this.DebtorProcessed != null)
							{
								Guid debtorId = new Guid(item.id);
								// The display name comes from the rows loaded before the loop,
								// matched by the request's id.
								string name = debtors.Rows.FirstOrDefault((DebtorRecord r) => r.Id == debtorId)
									.Name;
								this.DebtorProcessed?.Invoke(num6, name);
							}
						}
					}
				}
			}
			catch (WebException arg)
			{
				// A web or any other failure ends all remaining rounds. Counts saved before the
				// failure are still returned, after ProcessFinishedEvent.
				LogWebException(arg);
				this.RequestError?.Invoke(arg);
			}
			catch (Exception ex)
			{
				log.Error(StringTable.SyncFailedError(), ex);
				this.UnexpectedFailed?.Invoke(ex);
			}
			this.ProcessFinishedEvent?.Invoke();
			return num;
		}

		private List<Запрос_сообщений_по_должнику> BuildRequests(DebtorQueryResult resultSet)
		{
			List<Запрос_сообщений_по_должнику> list = new List<Запрос_сообщений_по_должнику>();
			foreach (DebtorRecord row in resultSet.Rows)
			{
				Запрос_сообщений_по_должнику запрос_сообщений_по_должнику = new Запрос_сообщений_по_должнику
				{
					id = row.Id.ToString(),
					ИНН = row.Inn,
					ОГРН = row.Ogrn,
					СНИЛС = row.Snils.Replace(StringTable.SnilsSeparator(), StringTable.EmptyText()).Replace(StringTable.SnilsAltSeparator(), StringTable.EmptyText()),
					revision_greater_than = row.LastRevision
				};
				list.Add(запрос_сообщений_по_должнику);
			}
			return list;
		}

		private List<FedresursMessageRecord> BuildRecords(Guid debtorId, List<ProcedurePlainMessage> procedureMessages, string innA)
		{
			List<FedresursMessageRecord> list = new List<FedresursMessageRecord>();
			foreach (ProcedurePlainMessage procedureMessage in procedureMessages)
			{
				// Each body is parsed as XML to decide publisher ownership. The decree type below
				// is read separately from the same text and narrowed to short.
				MessageData messageData = MessageData.ReadFromXmlText(procedureMessage.Body);
				if (IsPublishedByManager(messageData, innA))
				{
					FedresursMessageRecord fedresursMessageRecord = new FedresursMessageRecord();
					fedresursMessageRecord.Revision = procedureMessage.Revision;
					fedresursMessageRecord.Body = procedureMessage.Body;
					fedresursMessageRecord.MessageArbitralDecreeType = (short)XmlDeserializer.ReadEnumFromXml(fedresursMessageRecord.Body);
					fedresursMessageRecord.MessageGuid = messageData.MessageGUID;
					fedresursMessageRecord.PublishDate = messageData.PublishDate;
					fedresursMessageRecord.MessageType = messageData.MessageInfo.MessageType;
					fedresursMessageRecord.MessageNumber = messageData.Number;
					fedresursMessageRecord.DebtorId = debtorId;
					list.Add(fedresursMessageRecord);
				}
			}
			return list;
		}

		private bool IsPublishedByManager(MessageData message, string innA)
		{
			if (message != null)
			{
				// A message matches when either the arbitration manager in PublisherInfo or
				// ManagerPublisher has an INN equal to the key. A null message never matches.
				bool flag = message.PublisherInfo != null && message.PublisherInfo.ArbitrManager != null && message.PublisherInfo.ArbitrManager.INN == innA;
				bool flag2 = message.ManagerPublisher != null && message.ManagerPublisher.Inn == innA;
				return flag || flag2;
			}
			return false;
		}

		private int SaveMessages(FedresursMessageStore service, List<FedresursMessageRecord> messages)
		{
			try
			{
				service.SaveAll(messages);
				return messages.Count;
			}
			catch (DataMappingException e)
			{
				log.Error(e.Message, e);
				this.UpdateDbError?.Invoke(e);
				return 0;
			}
		}

		private void LogWebException(WebException e)
		{
			if (e.Response != null)
			{
				// The response is treated as HTTP so that its URL, numeric status and body text
				// can be put into one log message.
				HttpWebResponse httpWebResponse = (HttpWebResponse)e.Response;
				string responseUri = httpWebResponse.ResponseUri.ToString();
				int num = (int)httpWebResponse.StatusCode;
				string text = ReadResponseText(httpWebResponse);
				string message = new System.Text.StringBuilder().Append(StringTable.RequestErrorHeader()).AppendFormat(StringTable.RequestUrlFormat(), responseUri)
					.AppendFormat(StringTable.RequestStatusFormat(), num)
					.AppendFormat(StringTable.RequestResponseFormat(), text)
					.Append(StringTable.MessageTerminator())
					.ToString();
				log.Error(message, e);
			}
			else
			{
				string message = StringTable.NoResponseError();
				log.Error(message, e);
			}
		}

		private string ReadResponseText(HttpWebResponse response)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			try
			{
				int num = 0;
				using (var streamReader = new System.IO.StreamReader(response.GetResponseStream()))
				{
					// Reads at most 100 lines and joins them without line breaks. Any read error
					// is swallowed, so logging still gets whatever text was read.
					while (!streamReader.EndOfStream && num < 100)
					{
						builder.Append(streamReader.ReadLine());
						num++;
					}
				}
			}
			catch (Exception)
			{
			}
			return builder.ToString();
		}
	}
}
