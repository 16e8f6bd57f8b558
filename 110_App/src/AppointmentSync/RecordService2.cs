/*
 * Reads and writes meeting participant rows through a ProcedureAdapter2 on the shared
 * DbConnectionManager connection, and maps roles to display text. Each loader builds a fresh
 * adapter and points its data adapter's select command at one of the adapter's prepared commands.
 * It then binds a Guid and fills a new ParticipantDataSet. Each writer opens a ReadCommitted
 * transaction on the connection and enlists the commands it uses. It commits, or rolls back and
 * rethrows as DataAccessException. GetKindLabel and ParseKind translate CreditorRole to and from
 * text, while ComputeRatio and BuildSnapshot combine bulletin, report and contact loaders.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using App.Data2;
using App.Data4;
using App.Reporting;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using System.Runtime.InteropServices;

namespace AppointmentSync
{
	[ComVisible(true)]
	public class RecordService2
	{
		public const string UnknownParticipantText = "Участник собрания пока не известен";

		private static object SyncRoot = RuntimeHelpers.GetObjectValue(new object());

		public RecordService2()
		{
		}

		public static ParticipantDataSet LoadRecords(Guid id) // Получить информацию об участнике собрания по ID
		{
			try
			{
				ProcedureAdapter2 adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				ParticipantDataSet participants = new ParticipantDataSet();
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				// The id goes through RecordHelper.ToDbValue before binding. The same StringTable
				// parameter name is bound by DeleteRecords and by the delete command in
				// SaveChanges.
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.abp(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.Fill(participants);
				return participants;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				// Records the exception in the Visual Basic runtime error state, then keeps it as
				// the inner exception of the DataAccessException thrown next.
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				throw new DataAccessException(StringTable.abQ(), exc);
			}
		}

		public static ParticipantDataSet LoadRecordsLegacy(Guid id, bool flag = true)
		{
			throw new NotSupportedException();
		}

		public static ParticipantDataSet LoadAllRecords(Guid id)
		{
			try
			{
				ProcedureAdapter2 adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				ParticipantDataSet participants = new ParticipantDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.Fill(participants);
				return participants;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				throw new DataAccessException(StringTable.abq(), exc);
			}
		}

		private static ParticipantDataSet LoadRecordsByKind(Guid id, CreditorRole kind) // Получить участников собрания с определенным статусом в
																						 // рамках этого собрания
		{
			try
			{
				ProcedureAdapter2 adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				ParticipantDataSet participants = new ParticipantDataSet();
				// The adapter's InsertCommand serves as the query here. It takes two parameters:
				// the meeting id and the role.
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				// The checked cast throws OverflowException for a role value above 255, which the
				// catch below rethrows as DataAccessException.
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString757(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(checked((byte)kind))));
				adapter.DataAdapter.Fill(participants);
				return participants;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				throw new DataAccessException(StringTable.abq(), exc);
			}
		}

		public static object GetFieldValue(ManagerProcedureDataSet.ManagerProcedureRow procedure, CreditorRole kind, string fieldName, object defaultValue) // Функция возвращает значение указанного поля участника
																																							 // собрания по его ID, статусу в рамках конкретного
																																							 // собрания
		{
			// Queries by the procedure's IdentifierValue4, not by the procedure row itself.
			ParticipantDataSet participants = LoadRecordsByKind(procedure.IdentifierValue4, kind);
			object result;
			if (participants.Participants.Rows.Count == 0)
			{
				result = defaultValue;
			}
			else
			{
				ParticipantDataSet.ParticipantRow row = participants.Participants[0];
				// Only the first matching row is read, by reflection on the typed row. If
				// fieldName matches no public property, GetProperty returns null and the call
				// throws NullReferenceException.
				result = row.GetType().GetProperty(fieldName).GetValue(row, null);
			}

			return result;
		}

		public static ParticipantDataSet.ParticipantRow CreateRecord(ParticipantDataSet participants) // Получить новую запись участника собрания
		{
			// The row gets a new Guid in A but is not added to the table. The caller must add it
			// so that InsertRecords sees it as Added.
			ParticipantDataSet.ParticipantRow row = participants.Participants.NewParticipantRow();
			row.A = Guid.NewGuid();
			return row;
		}

		public static Guid InsertRecords(ParticipantDataSet participants) // Создание записи участника собрания
		{
			ProcedureAdapter2 adapter = null;
			try
			{
				adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				// GetChanges returns null when no row is Added. In that case the transaction is
				// rolled back and Guid.Empty is returned without touching the database.
				DataTable changes = participants.Participants.GetChanges(DataRowState.Added);
				if (changes is null)
				{
					adapter.Transaction.Rollback();
					return Guid.Empty;
				}

				participants.Merge(changes);
				// Only the insert command is enlisted in the transaction above, so this call is
				// meant for a dataset holding added rows.
				adapter.DataAdapter.Update(participants);
				// Reads from the change copy, so the returned id is the A value set before the
				// insert. With two added rows, the first row in table order supplies the id.
				ParticipantDataSet.ParticipantRow row = (ParticipantDataSet.ParticipantRow)changes.Rows[0];
				adapter.Transaction.Commit();
				return row.A;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.abR(), exc);
			}
		}

		public static void DeleteRecords(Guid id)
		{
			ProcedureAdapter2 adapter = null;
			try
			{
				adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.abp(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.abr(), exc);
			}
		}

		public static void UpdateRecords(ParticipantDataSet participants) // Сохранение записи участника собрания
		{
			ProcedureAdapter2 adapter = null;
			try
			{
				// Only Modified rows are sent. When there are none, the method returns before any
				// connection work or transaction.
				DataSet changes = participants.GetChanges(DataRowState.Modified);
				if (changes is null)
				{
					return;
				}

				adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				// Update accepts changes on the copy only, so rows in the caller's dataset stay
				// Modified until the caller accepts them.
				adapter.DataAdapter.Update(changes);
				adapter.Transaction.Commit();
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.abS(), exc);
			}
		}

		public static void SaveChanges(ParticipantDataSet participants)
		{
			ProcedureAdapter2 adapter = null;
			try
			{
				// Takes added, modified and deleted rows together, so all three commands run in
				// one transaction.
				DataSet changes = participants.GetChanges();
				if (changes != null)
				{
					adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
					adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
					adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
					adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
					adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
					// Binds the delete key to the source column named by StringTable, so each
					// deleted row supplies its own key value.
					DbAdapterHelper.AddSizedParameter(adapter.DataAdapter.DeleteCommand, StringTable.abp(), DbType.Guid, 0, StringTable.Procedure2IdColumn());
					adapter.DataAdapter.Update(changes);
					adapter.Transaction.Commit();
				}
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.abs(), exc);
			}
		}

		public static string GetKindLabel(CreditorRole kind, string format) // Получить наименование статуса в рамках собрания
		{
			string result;
			// Custom and any role not listed share one label, which ParseKind relies on when it
			// falls back.
			switch (kind)
			{
				case CreditorRole.CompetitiveCreditor:
					result = StringTable.abT();
					break;
				case CreditorRole.OwnerDebtor:
					result = StringTable.abt();
					break;
				case CreditorRole.WorkerDebtor:
					result = StringTable.abU();
					break;
				case CreditorRole.PartyDebtor:
					result = StringTable.abu();
					break;
				case CreditorRole.AuthorizedBody:
					result = StringTable.abV();
					break;
				case CreditorRole.Custom:
					result = StringTable.abv();
					break;
				default:
					result = StringTable.abv();
					break;
			}

			return result;
		}

		public static CreditorRole ParseKind(string label)
		{
			// Enum.GetValues yields members in ascending value order. The first member whose label
			// matches wins, so a label shared by several roles maps to the lowest of them.
			foreach (var item in Enum.GetValues(typeof(CreditorRole)))
			{
				CreditorRole kind = (CreditorRole)Conversions.ToInteger(item);
				// A binary, case-sensitive comparison; text that matches no label falls through to
				// Custom.
				if (Operators.CompareString(GetKindLabel(kind, StringTable.ao()), label, false) == 0)
				{
					return kind;
				}
			}

			return CreditorRole.Custom;
		}

		public static double ComputeRatio(global::Reporting.Assignment assignment, Guid firstId, Guid secondId)
		{
			CreditorMeetingDataSet.CreditorMeetingRow meeting = BulletinRepository.FindLatestBulletin(assignment.RecordId);
			// With no bulletin for the assignment's record, the ratio is 0.
			if (meeting != null)
			{
				SalesReport report = new SalesReport(assignment);
				double rate = report.CalculateRate(meeting.MeetingDate);
				double value = BulletinRepository.CalculateBulletinValue(assignment.RecordId, firstId, secondId);
				// A zero rate returns 0 instead of an infinite or NaN quotient. For example, value
				// 3 and rate 7 give 0.428571…, rounded to 0.42857.
				if (rate != 0.0)
				{
					double number = value / rate;
					return Math.Round(number, 5);
				}
			}

			return 0.0;
		}

		public static ParticipantDataSet LoadRecordsByCommand(Guid id) // Получить информацию участника собрания по ID
		{
			try
			{
				ProcedureAdapter2 adapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
				ParticipantDataSet participants = new ParticipantDataSet();
				adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.Fill(participants);
				return participants;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				throw new DataAccessException(StringTable.abq(), exc);
			}
		}

		public static BankContactCollection BuildSnapshot(bool includeTotals, Guid ruId, byte ticketType)
		{
			Guid guid = default(Guid);

			// Takes the first procedure row, so an id with no procedure throws here.
			ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(ruId).ManagerProcedures[0];
			BankContactCollection all = DataSetLoader.LoadByIdOptional(procedure.IdentifierValue4, false);
			// Copies keep the all, all-copy and filtered results independent, so removing rows
			// from one does not change another.
			BankContactCollection allCopy = (BankContactCollection)all.Copy();
			BankContactCollection included = DataSetLoader.LoadByIdOptional(procedure.IdentifierValue4, true);
			BankContactCollection remaining = DataSetLoader.LoadByIdExcludingDate(procedure.IdentifierValue4, false, DateTime.MinValue);
			// Removes from remaining every row whose Id appears in the included set. The inner
			// loop repeats so that duplicate rows with the same Id are all removed.
			foreach (Guid item in included.Contacts.Select((BankContactCollection.ContactRow m) => m.Id))
			{
				guid = item;
				while (true)
				{
					// The lambda reads guid when it runs, and FirstOrDefault runs it at once, so
					// each pass matches the current id.
					BankContactCollection.ContactRow row = remaining.Contacts.Where((BankContactCollection.ContactRow p) => p.Id == guid).FirstOrDefault();
					if (row == null)
					{
						break;
					}

					remaining.Contacts.RemoveContactRow(row);
				}
			}

			// filtered is all contacts minus those left in remaining. For example, with all
			// {A,B,C}, included {A} and remaining {A,B}, remaining becomes {B} and filtered
			// becomes {A,C}.
			BankContactCollection filtered = (BankContactCollection)allCopy.Copy();
			foreach (Guid item2 in remaining.Contacts.Select((BankContactCollection.ContactRow m) => m.Id))
			{
				guid = item2;
				while (true)
				{
					BankContactCollection.ContactRow row = filtered.Contacts.Where((BankContactCollection.ContactRow p) => p.Id == guid).FirstOrDefault();
					if (row == null)
					{
						break;
					}

					filtered.Contacts.RemoveContactRow(row);
				}
			}

			BankContactCollection result;
			// Type 0 gives every contact. Type 1 gives every contact or the filtered set,
			// depending on includeTotals. Any other value gives the contacts not in the included
			// set.
			switch (ticketType)
			{
				case 0:
					result = all;
					break;
				case 1:
					// IIf evaluates both branches, which is harmless here since both sets are
					// already built.
					result = (BankContactCollection)Microsoft.VisualBasic.Interaction.IIf(includeTotals, allCopy, filtered);
					break;
				default:
					result = remaining;
					break;
			}

			// Addresses are formatted only in the returned set.
			AddressRepository.FormatAllAddresses(result);
			return result;
		}
	}
}
