/*
 * Creates and refreshes the calendar appointments tied to a creditor meeting row, and supplies
 * static helpers that read and write claim and creditor rows through data adapters built on
 * DbConnectionManager.Connection. CreateMeetingAppointments resolves the meeting's procedure and
 * inserts a type-18 registration appointment and, unless the kind is 3, a type-17 acquaintance
 * appointment, both carrying the meeting row Id as RefID. UpdateMeetingAppointments later loads
 * appointments by procedure id and meeting id, rewrites their texts and dates by type, and sets
 * their completion state. TaskHistoryBuilder supplies the one-entry history JSON stored on each
 * new appointment. Most write helpers open a ReadCommitted transaction, attach it to the adapter
 * command they run, then commit or roll back, and rethrow failures wrapped in DataAccessException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using log4net;
using GARTARO.Domain;
using OBVEVO.Domain.CreditorMeetings;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
namespace AppointmentSync
{
	[ComVisible(true)]
	public class MeetingAppointmentService
	{
		public static ILog Log = LogManager.GetLogger(typeof(MeetingAppointmentService));

		private const string RegistrationStartTemplate = "Начало регистрации участников {0} {1} ({2}) дата: {3}, время: {4}";

		private const string RegistrationShortTemplate = "В {0} начало регистрации {1}";

		private const string AcquaintanceStartTemplate = "Начало ознакомления с документами к {0} {1}, ({2}) дата: {3}, время: {4}";

		private const string AcquaintanceShortTemplate = "В {0} начало ознакомления с документами";

		/// <summary>
		/// Authors and assigns both appointments to the given user, with TaskStatus 1 and Done
		/// false. Any failure inside the try, including a missing procedure or a failing insert, is
		/// rethrown as DataAccessException with the original as inner exception. If the second
		/// insert fails, the first has already been passed to CreateAppointment.
		/// </summary>
		public static void CreateMeetingAppointments(BulletinDataSet.CreditorMeetingRow meetingRow, User user)
		{
			string text = string.Empty;
			string text2 = string.Empty;
			// Kinds 0 and 1 share one pair of labels. A kind outside 0 to 4 leaves both labels
			// empty, so the texts below are formatted with blank names instead of failing.
			if (meetingRow.MeetingKind == 0 || meetingRow.MeetingKind == 1)
			{
				text = StringTable.MeetingKindAName();
				text2 = StringTable.MeetingKindAAcquaintanceName();
			}
			if (meetingRow.MeetingKind == 2)
			{
				text = StringTable.MeetingKindBName();
				text2 = StringTable.MeetingKindBAcquaintanceName();
			}
			if (meetingRow.MeetingKind == 3)
			{
				text = StringTable.MeetingKindCName();
				text2 = StringTable.MeetingKindCAcquaintanceName();
			}
			if (meetingRow.MeetingKind == 4)
			{
				text = StringTable.MeetingKindDName();
				text2 = StringTable.MeetingKindDAcquaintanceName();
			}
			try
			{
				// Only the first procedure row is used. An empty result throws, and the catch
				// below rewraps that as DataAccessException.
				ManagerProcedureDataSet.ManagerProcedureRow debtorCaseRow = ProcedureService.LoadByIdentifier(meetingRow.ProcedureId).Procedures.FirstOrDefault();
				if (debtorCaseRow == null)
				{
					throw new Exception(StringTable.ProcedureNotFoundMessage());
				}
				// MeetingData holds the meeting as JSON. Here only its meeting and acquaintance
				// addresses are read.
				Meeting meeting = JsonConvert.DeserializeObject<Meeting>(meetingRow.MeetingData);
				string text3 = StringTable.RegistrationStartFormat();
				object[] array = new object[5]
				{
					text,
					debtorCaseRow.DebtorName,
					debtorCaseRow.CaseNumber,
					meetingRow.MeetingDate.ToShortDateString(),
					meetingRow.MeetingDate.ToShortTimeString()
				};
				string text4 = string.Format(text3, array);
				// Notes are the optional prefix, a separator and the description. For example,
				// prefix "X" gives "X" + separator + description, while a null or empty prefix
				// gives the description alone.
				string text5 = (string.IsNullOrEmpty(meetingRow.NotePrefix) ? string.Empty : (meetingRow.NotePrefix + StringTable.NoteSeparator())) + text4;
				string text6 = string.Format(StringTable.RegistrationShortFormat(), meetingRow.MeetingDate.ToShortTimeString(), text);
				// A meeting without an address object stores an empty string, not null.
				string text7 = ((meeting.MeetingAddress != null) ? meeting.MeetingAddress.AddressString : string.Empty);
				// Type 18 marks the registration appointment. UpdateMeetingAppointments switches
				// on this same code, so the two methods must agree on it.
				AppointmentService.CreateAppointment(new Appointment
				{
					AuthorID = user.Id,
					AssigneeId = user.Id,
					TaskStatus = 1,
					Histories = TaskHistoryBuilder.BuildHistoryJson(user),
					ManProcID = debtorCaseRow.IdentifierValue4,
					DebtorID = debtorCaseRow.DebtorId,
					Notes = text5,
					LawText = StringTable.MeetingLawText(),
					Done = false,
					AppointmentDate = meetingRow.MeetingDate,
					AppointmentEndDate = meetingRow.MeetingEndDate,
					RefID = meetingRow.Id,
					Type = 18,
					ShortDescription = text6,
					Description = text4,
					Address = text7
				}, null);
				// Kind 3 gets no acquaintance appointment. For the other kinds the text variables
				// are reused with the acquaintance date, end date and address, and the type is 17.
				if (meetingRow.MeetingKind != 3)
				{
					text4 = string.Format(StringTable.AcquaintanceStartFormat(), text2, debtorCaseRow.DebtorName, debtorCaseRow.CaseNumber, meetingRow.AcquaintanceDate.ToShortDateString(), meetingRow.AcquaintanceDate.ToShortTimeString());
					text5 = (string.IsNullOrEmpty(meetingRow.NotePrefix) ? string.Empty : (meetingRow.NotePrefix + StringTable.NoteSeparator())) + text4;
					text6 = string.Format(StringTable.AcquaintanceShortFormat(), meetingRow.AcquaintanceDate.ToShortTimeString());
					text7 = ((meeting.AcquaintanceAddress != null) ? meeting.AcquaintanceAddress.AddressString : string.Empty);
					AppointmentService.CreateAppointment(new Appointment
					{
						AuthorID = user.Id,
						AssigneeId = user.Id,
						TaskStatus = 1,
						Histories = TaskHistoryBuilder.BuildHistoryJson(user),
						ManProcID = debtorCaseRow.IdentifierValue4,
						DebtorID = debtorCaseRow.DebtorId,
						Notes = text5,
						LawText = StringTable.MeetingLawText(),
						Done = false,
						AppointmentDate = meetingRow.AcquaintanceDate,
						AppointmentEndDate = meetingRow.AcquaintanceEndDate,
						RefID = meetingRow.Id,
						Type = 17,
						ShortDescription = text6,
						Description = text4,
						Address = text7
					}, null);
				}
			}
			catch (Exception ex)
			{
				// Records the exception for the Visual Basic runtime's error state before it is
				// wrapped and rethrown.
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				throw new DataAccessException(StringTable.MeetingAppointmentsSaveError(), ex2);
			}
		}

		/// <summary>
		/// Unlike creation, this method has no catch. A missing procedure throws a plain Exception,
		/// and appointment update errors propagate unwrapped. The procedure is looked up even when
		/// no appointments are found.
		/// </summary>
		public static void UpdateMeetingAppointments(BulletinDataSet.CreditorMeetingRow meetingRow)
		{
			List<Appointment> list = AppointmentService.LoadAppointmentsByPair(meetingRow.ProcedureId, meetingRow.Id);
			Meeting meeting = JsonConvert.DeserializeObject<Meeting>(meetingRow.MeetingData);
			string text = string.Empty;
			string text2 = string.Empty;
			if (meetingRow.MeetingKind == 0 || meetingRow.MeetingKind == 1)
			{
				text = StringTable.MeetingKindAName();
				text2 = StringTable.MeetingKindAAcquaintanceName();
			}
			if (meetingRow.MeetingKind == 2)
			{
				text = StringTable.MeetingKindBName();
				text2 = StringTable.MeetingKindBAcquaintanceName();
			}
			if (meetingRow.MeetingKind == 3)
			{
				text = StringTable.MeetingKindCName();
				text2 = StringTable.MeetingKindCAcquaintanceName();
			}
			if (meetingRow.MeetingKind == 4)
			{
				text = StringTable.MeetingKindDName();
				text2 = StringTable.MeetingKindDAcquaintanceName();
			}
			ManagerProcedureDataSet.ManagerProcedureRow debtorCaseRow = ProcedureService.LoadByIdentifier(meetingRow.ProcedureId).Procedures.FirstOrDefault();
			if (debtorCaseRow == null)
			{
				throw new Exception(StringTable.ProcedureNotFoundMessage());
			}
			// Texts are built lazily, once per appointment type, on the first matching
			// appointment. Later duplicates of the same type reuse them, so two type-18 rows
			// receive identical descriptions.
			string text3 = null;
			string text4 = null;
			string shortDescription = null;
			string address = null;
			string text5 = null;
			string text6 = null;
			string shortDescription2 = null;
			string address2 = null;
			foreach (Appointment item in list)
			{
				// Appointments with a type other than 17 or 18 keep their texts and dates. They
				// still pass through the completion update and save below.
				switch (item.Type)
				{
				case 18:
					if (string.IsNullOrEmpty(text3))
					{
						text3 = string.Format(StringTable.RegistrationStartFormat(), text, debtorCaseRow.DebtorName, debtorCaseRow.CaseNumber, meetingRow.MeetingDate.ToShortDateString(), meetingRow.MeetingDate.ToShortTimeString());
						text4 = (string.IsNullOrEmpty(meetingRow.NotePrefix) ? string.Empty : (meetingRow.NotePrefix + StringTable.NoteSeparator())) + text3;
						shortDescription = string.Format(StringTable.RegistrationShortFormat(), meetingRow.MeetingDate.ToShortTimeString(), text);
						address = ((meeting.MeetingAddress != null) ? meeting.MeetingAddress.AddressString : string.Empty);
					}
					item.AppointmentDate = meetingRow.MeetingDate;
					item.AppointmentEndDate = meetingRow.MeetingEndDate;
					item.Address = address;
					item.Notes = text4;
					item.ShortDescription = shortDescription;
					item.Description = text3;
					break;
				case 17:
					if (string.IsNullOrEmpty(text5))
					{
						text5 = string.Format(StringTable.AcquaintanceStartFormat(), text2, debtorCaseRow.DebtorName, debtorCaseRow.CaseNumber, meetingRow.AcquaintanceDate.ToShortDateString(), meetingRow.AcquaintanceDate.ToShortTimeString());
						text6 = (string.IsNullOrEmpty(meetingRow.NotePrefix) ? string.Empty : (meetingRow.NotePrefix + StringTable.NoteSeparator())) + text5;
						shortDescription2 = string.Format(StringTable.AcquaintanceShortFormat(), meetingRow.AcquaintanceDate.ToShortTimeString());
						address2 = ((meeting.AcquaintanceAddress != null) ? meeting.AcquaintanceAddress.AddressString : string.Empty);
					}
					item.AppointmentDate = meetingRow.AcquaintanceDate;
					item.AppointmentEndDate = meetingRow.AcquaintanceEndDate;
					item.Address = address2;
					item.Notes = text6;
					item.ShortDescription = shortDescription2;
					item.Description = text5;
					break;
				}
				// Done is true when the meeting status is incomplete or completed, or the row is
				// closed. It is written every time, so a previously done appointment goes back to
				// false when none of these hold. Done appointments get status 3. Otherwise status
				// 0 is raised to 1 and any other status is kept.
				bool flag = (item.Done = meeting.Status.IsIncomplited || meeting.Status.IsCompleted || meetingRow.IsClosed);
				if (flag)
				{
					item.TaskStatus = 3;
				}
				else if (item.TaskStatus == 0)
				{
					item.TaskStatus = 1;
				}
				// Each appointment is saved with its own call. No transaction spans the loop, so a
				// failure midway leaves the earlier ones already updated.
				AppointmentService.UpdateAppointment(item);
			}
		}

	}
	[ComVisible(true)]
	public class TaskHistoryBuilder
	{
		/// <summary>
		/// Uses FullName when it is non-empty, otherwise Login. Returns a JSON array holding a
		/// single created entry stamped with local DateTime.Now. This array is the initial
		/// Histories value of each appointment built by CreateMeetingAppointments.
		/// </summary>
		public static string BuildHistoryJson(User user)
		{
			string value = user.Login;
			if (!string.IsNullOrEmpty(user.FullName))
			{
				value = user.FullName;
			}
			TaskHistoryItem taskHistoryItem = new TaskHistoryItem
			{
				TaskDate = DateTime.Now,
				Descr = StringTable.TaskCreatedHistoryText(),
				UserName = value
			};
			return JsonConvert.SerializeObject(new List<TaskHistoryItem> { taskHistoryItem });
		}
	}
	[ComVisible(true)]
	public class ClaimDataLoader
	{
		public ClaimDataLoader()
		{
		}

		/// <summary>
		/// Uses the adapter's UpdateCaseBookCommand as its select command, binds the procedure id
		/// parameter, and fills a new CreditorRegistryDataSet that is returned to the caller. Any
		/// error, including adapter construction, is wrapped as DataAccessException.
		/// </summary>
		public static CreditorRegistryDataSet LoadClaimData(Guid procedureId)
		{
			try
			{
				ClaimCaseBookAdapter adapter = new ClaimCaseBookAdapter(ref DbConnectionManager.Connection);
				CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
				adapter.DataAdapter.SelectCommand = adapter.UpdateCaseBookCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ManagerProcedureIdParameter(), RecordHelper.ToDbValue(procedureId));
				adapter.DataAdapter.Fill(registry);
				return registry;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.ClaimLoadError(), ex);
			}
		}
	}
	[ComVisible(true)]
	public class CreditorClaimSaver
	{
		public CreditorClaimSaver()
		{
		}

		/// <summary>
		/// Copies the claim fields onto a row obtained from DataSetLoader2.CreateEntry. SessionId
		/// is set to the row's own Id, whatever CreateEntry assigned. On success it returns that Id
		/// after commit.
		/// </summary>
		public static Guid SaveCreditorClaim(CourtCreditorClaim claim, Guid ownerId)
		{
			CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
			CreditorRegistryDataSet.CreditorRow row = DataSetLoader2.CreateEntry(registry);
			row.CreditorName = claim.CreditorName;
			row.CreditorAddress = claim.CreditorAdress;
			row.SessionId = row.Id;
			row.QueueNumber = claim.QueueNumber;
			row.OwnerId = ownerId;
			row.RecordId = claim.ManProcId;
			row.Part = claim.Part;
			ClaimRegistryDataAccess dataAccess = null;
			try
			{
				dataAccess = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				// Only InsertCommand is enlisted in the transaction, so the Update relies on the
				// single added row producing an insert. The null-conditional rollback covers a
				// failure before the adapter or transaction exists.
				dataAccess.Transaction = dataAccess.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				dataAccess.DataAdapter.InsertCommand.Transaction = dataAccess.Transaction;
				registry.Creditors.AddCreditorRow(row);
				dataAccess.DataAdapter.Update(registry);
				dataAccess.Transaction.Commit();
				return row.Id;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				dataAccess?.Transaction?.Rollback();
				throw new DataAccessException(StringTable.CreditorClaimSaveError(), ex2);
			}
		}
	}
	[ComVisible(true)]
	public class CreditorTableAccess
	{
		private static ILog Log = LogFactory.GetLogger();
		public const string ClaimTypeCode = "C";

		public CreditorTableAccess()
		{
		}

		/// <summary>
		/// Appends a filter to the text of the adapter's SecondaryCommand and fills a new
		/// ProcedureDataSet with the result.
		/// </summary>
		public static ProcedureDataSet LoadAllCreditors()
		{
			try
			{
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				ProcedureDataSet data = new ProcedureDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;
				selectCommand.CommandText += StringTable.LoadAllCreditorsFilter();
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.CreditorsLoadError(), ex);
			}
		}

		public static ProcedureDataSet LoadCreditorsById(Guid id)
		{
			ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
			// The adapter creation and this warning, which names the class, both run before the
			// try. Errors there escape without being wrapped.
			Log.WarnFormat(StringTable.ClassUsageWarningFormat(), typeof(CreditorTableAccess).Name);
			try
			{
				ProcedureDataSet data = new ProcedureDataSet();
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.CreditorLoadError(), ex);
			}
		}

		/// <summary>
		/// The new row gets a fresh Guid but is not added to the Creditors table. The caller must
		/// add it before InsertCreditors will see it as an Added row.
		/// </summary>
		public static ProcedureDataSet.CreditorRow CreateCreditorRow(ProcedureDataSet data)
		{
			ProcedureDataSet.CreditorRow row = data.Creditors.NewCreditorRow();
			row.Id = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// When the caller passes a transaction, this method neither commits nor rolls back and
		/// leaves both to the caller. Without one, it opens, commits and rolls back its own. It
		/// returns the Id of the first Added creditor row.
		/// </summary>
		public static Guid InsertCreditors(ProcedureDataSet data, IDbTransaction transaction = null)
		{
			ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
			try
			{
				if (transaction == null)
				{
					adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					adapter.Transaction = transaction;
				}
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.Creditors.GetChanges(DataRowState.Added));
				// GetChanges returns null when no rows are in the Added state. In that case the
				// call ends in an exception that is wrapped as DataAccessException.
				ProcedureDataSet.CreditorRow row = (ProcedureDataSet.CreditorRow)data.Creditors.GetChanges(DataRowState.Added).Rows[0];
				if (transaction == null)
				{
					adapter.Transaction.Commit();
				}
				return row.Id;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				if (transaction == null)
				{
					adapter.Transaction?.Rollback();
				}
				throw new DataAccessException(StringTable.CreditorSaveError(), ex2);
			}
		}

		/// <summary>
		/// Sends only Modified rows from the whole data set, under a transaction enlisted on
		/// UpdateCommand alone. Added and deleted rows are not written here.
		/// </summary>
		public static void UpdateCreditors(ProcedureDataSet data)
		{
			ItemAdapter adapter = null;
			try
			{
				adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(data.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.CreditorSaveError(), ex2);
			}
		}

		/// <summary>
		/// Runs the lookup command as a scalar query bound to the creditor id. A database null
		/// reads as false; any other value goes through the Visual Basic Boolean conversion, so 1
		/// gives true and 0 gives false.
		/// </summary>
		public static bool HasCreditorFlag(Guid id)
		{
			ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
			try
			{
				DbAdapterHelper.AddValueParameter(adapter.ItemLookupCommand, StringTable.CreditorIdParameter(), id);
				object value = RuntimeHelpers.GetObjectValue(adapter.ItemLookupCommand.ExecuteScalar());
				if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(value)))
				{
					return false;
				}
				return Conversions.ToBoolean(value);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.CreditorFlagReadError(), ex);
			}
		}

		/// <summary>
		/// Runs DeleteCommand directly with the id parameter, bypassing the data adapter, inside
		/// its own transaction. The commit follows only a successful execution.
		/// </summary>
		public static void DeleteCreditor(Guid id)
		{
			ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
			try
			{
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DeleteCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(id));
				adapter.DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.CreditorDeleteError(), ex2);
			}
		}
	}
}
