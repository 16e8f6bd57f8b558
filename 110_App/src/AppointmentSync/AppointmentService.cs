/*
 * Static data-access service for appointment (task) rows, held in AppointmentDataSet and written
 * through TaskDataAdapter on the shared DbConnectionManager.Connection. Creation paths build
 * Appointment objects from action rows or status rows. They compute due dates with
 * CalculateAppointmentDate and ShiftDate, set SendToGoogleCalendar from JSON settings, then add
 * rows and insert them in a transaction. Load paths fill a data set with one of the adapter's
 * commands and map rows back to Appointment lists sorted by date, joining procedure rows for case
 * numbers. Update and delete paths mostly open a ReadCommitted transaction when the caller passes
 * none, and wrap failures in DataAccessException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using GARTARO.Domain;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Quarters;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Efrsb;

namespace AppointmentSync
{
	/// <summary>
	/// Every member is static, so the class keeps no instance state; the shared Logger is its only
	/// field.
	/// </summary>
	[ComVisible(true)]
	public class AppointmentService
	{
		/// <summary>
		/// Shared by all methods: debug traces of computed or changed dates, and an info entry when
		/// a status cannot produce an appointment.
		/// </summary>
		public static ILog Logger = LogManager.GetLogger((typeof(AppointmentService)));

		/// <summary>
		/// Sets the sync flag, adds one row to a fresh data set and inserts it through the
		/// one-argument InsertAddedRows, which opens and commits its own transaction. The
		/// transaction argument is passed only to the settings lookup. Returns the generated id. A
		/// DataAccessException from the insert is wrapped a second time here.
		/// </summary>
		public static Guid CreateAppointment(Appointment appointment, IDbTransaction transaction = null)
		{
			AppointmentDataSet appointments = new AppointmentDataSet();
			try
			{
				// The OR means settings can switch sync on, but a true already set by the caller
				// stays true.
				appointment.SendToGoogleCalendar = IsGoogleSyncEnabled(appointment.Type, transaction) || appointment.SendToGoogleCalendar;
				Guid result = AddAppointmentRow(appointment, appointments);
				InsertAddedRows(appointments);
				return result;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vj(), ex);
			}
		}

		/// <summary>
		/// Flags are set for all items first. Rows are then added in list order, so the returned
		/// ids match the input index for index. All rows go to the database in one insert call
		/// within the given transaction, and nothing here commits it. An empty list adds no rows,
		/// makes no database write and returns an empty list. There is no try block, so insert
		/// errors surface as the DataAccessException thrown below.
		/// </summary>
		public static List<Guid> CreateAppointments(List<Appointment> appointments, IDbTransaction transaction = null)
		{
			List<Guid> result = new List<Guid>();
			AppointmentDataSet appointmentData = new AppointmentDataSet();
			ApplyGoogleSyncFlags(appointments, transaction);
			foreach (Appointment item in appointments)
			{
				Guid id = AddAppointmentRow(item, appointmentData);
				result.Add(id);
			}
			InsertAddedRows(appointmentData, transaction);
			return result;
		}

		/// <summary>
		/// Changes the caller's Appointment objects in place. Each item triggers its own settings
		/// load in IsGoogleSyncEnabled, so n items mean n reads of the settings record.
		/// </summary>
		private static void ApplyGoogleSyncFlags(List<Appointment> appointments, IDbTransaction transaction = null)
		{
			foreach (Appointment item in appointments)
				item.SendToGoogleCalendar = IsGoogleSyncEnabled(item.Type, transaction) || item.SendToGoogleCalendar;
		}

		/// <summary>
		/// Copies the appointment into a new row with a fresh Guid and appends it to table A, where
		/// it stays in the Added state until InsertAddedRows. Casenumber, UpdatedDate and
		/// ProcedureType are not copied into the row. When ManProcID has no value, row.P() is
		/// called instead of assigning row.B.
		/// </summary>
		private static Guid AddAppointmentRow(Appointment appointment, AppointmentDataSet appointments)
		{
			AppointmentDataSet.AppointmentRow row = appointments.A.P();
			row.A = Guid.NewGuid();
			row.a = appointment.AuthorID;
			row.b = appointment.DebtorID;
			if (appointment.ManProcID.HasValue)
				row.B = appointment.ManProcID.Value;
			else row.P();
			row.C = appointment.AppointmentDate;
			row.c = appointment.ShortDescription;
			row.D = appointment.Description;
			row.e = appointment.Done;
			row.E = appointment.LawText;
			row.d = appointment.Notes;
			row.F = appointment.Type;
			row.G = appointment.Debtor;
			row.f = appointment.RefID;
			row.H = appointment.Tag;
			row.g = appointment.Priority;
			row.h = appointment.GoogleEventId;
			row.j = appointment.IsUnread;
			row.I = appointment.SendToGoogleCalendar;
			row.K = appointment.Address;
			row.k = appointment.Url;
			row.L = appointment.HearingPlace;
			// The end date is copied only when it is not before the start. A start of 10:00 with
			// an end of 09:00 leaves row.i unset, while an end equal to the start is stored.
			if (DateTime.Compare(appointment.AppointmentEndDate, appointment.AppointmentDate) >= 0)
				row.i = appointment.AppointmentEndDate;
			row.N = appointment.AssigneeId;
			row.M = appointment.TaskStatus;
			row.m = appointment.Histories;
			appointments.A.A(row);
			// The generated id is the only way the caller learns the new row's key.
			return row.A;
		}

		/// <summary>
		/// Loads the settings record whose id comes from ChangeTracker.A().b(). It uses the
		/// caller's transaction connection when one is given, otherwise the plain LoadById. Column
		/// F of the first row is parsed as a JSON object. One of two keys is chosen by whether the
		/// type is a meeting type, and the stored value under that key decides the result.
		/// </summary>
		private static bool IsGoogleSyncEnabled(int appointmentType, IDbTransaction transaction = null)
		{
			Guid id = ChangeTracker.A().b().Id;
			QueryResult settings = null;
			if (transaction != null)
				settings = RecordCommands.LoadByIdFull(id, transaction.Connection, transaction);
			else settings = RecordCommands.LoadById(id);
			// No settings row means sync stays off for every type.
			if (settings.A.k == 0)
				return false;
			string json = settings.A[0].F;
			Dictionary<string, object> values = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(json);
			// A JSON value of null deserializes to null. Replacing it with an empty dictionary
			// makes the key check below return false instead of throwing.
			if (values == null)
				values = new Dictionary<string, object>();
			// These eleven meeting-related types share one settings key; every other type is
			// looked up under the second key.
			AppointmentType[] meetingTypes = new AppointmentType[11]
			{
				AppointmentType.Assembly,
				AppointmentType.AssemblyNotification,
				AppointmentType.AssemblyProtocol,
				AppointmentType.AssemblyElrolor,
				AppointmentType.AssemblyResultFedresurse,
				AppointmentType.AssemblyDocs,
				AppointmentType.AssemblyReg,
				AppointmentType.EfrsbCreditorMeeting,
				AppointmentType.EfrsbCommitteeMeeting,
				AppointmentType.EfrsbWorkerMeeting,
				AppointmentType.EfrsbParticipantsBuildingMeeting
			};
			string key = meetingTypes.Contains((AppointmentType)appointmentType) ? StringTable.vK() : StringTable.vk();
			// A key that is absent from the stored settings counts as disabled.
			if (!values.ContainsKey(key))
				return false;
			// Convert.ToBoolean accepts a boolean or text such as "true"; a stored value it cannot
			// convert throws, which CreateAppointment then wraps.
			return Convert.ToBoolean(RuntimeHelpers.GetObjectValue(values[key]));
		}

		/// <summary>
		/// Owns the transaction it opens on the shared connection: it commits on success, and on
		/// failure rolls back and wraps the error. Any DataAccessException from the inner overload
		/// is wrapped once more.
		/// </summary>
		private static void InsertAddedRows(AppointmentDataSet appointments)
		{
			IDbTransaction dbTransaction = null;
			try
			{
				dbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				InsertAddedRows(appointments, dbTransaction);
				dbTransaction.Commit();
			}
			catch (Exception ex)
			{
				// BeginTransaction itself may throw before assignment, leaving dbTransaction null,
				// so rollback is attempted only when a transaction exists.
				if (dbTransaction != null)
					dbTransaction.Rollback();
				throw new DataAccessException(StringTable.vj(), ex);
			}
		}

		/// <summary>
		/// Writes only rows in the Added state. It binds the given transaction to the insert
		/// command and never commits or rolls back; the caller owns the transaction.
		/// </summary>
		private static void InsertAddedRows(AppointmentDataSet appointments, IDbTransaction transaction)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				DataTable changes = appointments.A.GetChanges(DataRowState.Added);
				// DataTable.GetChanges returns null when no row has the requested state, so an
				// empty or already-saved table returns before any database call.
				if (changes == null || changes.Rows.Count == 0)
					return;
				adapter.Transaction = transaction;
				// The adapter's insert command is enlisted explicitly, so every added row is
				// written under the same transaction.
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				// Update goes through the whole data set, but only the Added rows produce inserts;
				// afterwards they are accepted and no longer count as added.
				adapter.DataAdapter.Update(appointments);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vj(), ex);
			}
		}

		/// <summary>
		/// Hands every row of actions.A, as a list, to CreateAppointmentsForRows, which does the
		/// filtering and saving.
		/// </summary>
		public static void CreateAppointmentsForActionSet(ManagerProcedureDataSet.ManagerProcedureRow procedure, ActionSet actions, User user, IDbTransaction transaction = null)
		{
			CreateAppointmentsForRows(procedure, actions.A.ToList(), user, transaction);
		}

		/// <summary>
		/// Builds appointments without saving them. Actions whose D is 0, or whose v() is true,
		/// need a matching status: same action id, same procedure, a non-empty planned date, and
		/// not done. That status's planned date becomes the appointment date. Other actions get
		/// their date from procedure dates alone. Any action whose date ends up empty is logged and
		/// skipped. Author is Guid.Empty and Type is 1 for each result.
		/// </summary>
		public static List<Appointment> BuildAppointmentsForActions(ManagerProcedureDataSet.ManagerProcedureRow procedure, List<ActionSet.ContactPerson> actions, List<ActionStatus> statuses)
		{
			List<Appointment> list = new List<Appointment>();
			foreach (ActionSet.ContactPerson item in actions)
			{
				ActionStatus status = null;
				if (item.D == 0 || item.v())
				{
					// Uses the same predicate as the FirstOrDefault below. When several statuses
					// match, the first in list order supplies the planned date; statuses of other
					// procedures or already done are never used.
					if (statuses.Where((ActionStatus candidate) => candidate.ActionID == item.A && candidate.ManProcID == procedure.IdentifierValue4 && !IsEmptyDate(candidate.PlannedDate) && !candidate.IsDone).Count() <= 0)
						continue;
					status = statuses.FirstOrDefault((ActionStatus candidate) => candidate.ActionID == item.A && candidate.ManProcID == procedure.IdentifierValue4 && !IsEmptyDate(candidate.PlannedDate) && !candidate.IsDone);
					Logger.DebugFormat(StringTable.vL(), item.A, status.ManProcID);
				}
				DateTime date;
				// For the other kind of action, status stays null, so MinValue is passed and only
				// a procedure date can produce a date.
				if (status != null)
					date = CalculateAppointmentDate(procedure, item, status.PlannedDate);
				else
					date = CalculateAppointmentDate(procedure, item, DateTime.MinValue);

				// Empty covers both DateTime.MinValue and 1 January 1900, as tested in
				// IsEmptyDate.
				if (IsEmptyDate(date))
					Logger.DebugFormat(StringTable.vl(), item.A, procedure.IdentifierValue4);
				else
					list.Add(new Appointment
					{
						AuthorID = Guid.Empty,
						Description = item.d,
						ShortDescription = item.b,
						ManProcID = procedure.IdentifierValue4,
						DebtorID = procedure.B,
						Notes = string.Empty,
						LawText = item.C,
						Done = false,
						Type = 1,
						Debtor = procedure.e,
						RefID = item.A,
						Tag = item.c,
						Priority = 0,
						AppointmentDate = date,
						Casenumber = procedure.G
					});
			}
			return list;
		}

		/// <summary>
		/// For actions with D of 0, or v() true, the result is plannedDate, with an empty planned
		/// date (including 1900-01-01) normalised to MinValue. For other actions, action.H is
		/// matched against seven StringTable keys using binary, case-sensitive comparison. Each key
		/// picks one procedure date column, used only when that column's null check passes. The
		/// date is shifted by direction h, months g, days G and the working-days flag I. A
		/// non-matching H or a null column leaves MinValue, and then a non-empty plannedDate is
		/// used instead.
		/// </summary>
		public static DateTime CalculateAppointmentDate(ManagerProcedureDataSet.ManagerProcedureRow procedure, ActionSet.ContactPerson action, DateTime plannedDate = default(DateTime))
		{
			DateTime result;
			if (action.D == 0 || action.v())
				if (!IsEmptyDate(plannedDate))
					result = plannedDate;
				else
					result = DateTime.MinValue;
			else
			{
				string baseDateKind = action.H;
				string direction = string.Empty;
				// When action.w() is true the direction stays empty, and ShiftDate treats any
				// direction other than its backward key as forward.
				if (!action.w())
					direction = action.h;
				DateTime x = DateTime.MinValue;
				if (Operators.CompareString(baseDateKind, StringTable.vM(), false) == 0)
				{
					// The first key prefers DateValue13 and falls back to DateValue1 only when
					// column 36 is null and Bj() is false; if both checks fail, x stays MinValue.
					if (!procedure.IsColumn36Null())
						x = ShiftDate(procedure.DateValue13, direction, action.g, action.G, action.I);
					else if (!procedure.Bj())
						x = ShiftDate(procedure.DateValue1, direction, action.g, action.G, action.I);
				}
				else if (Operators.CompareString(baseDateKind, StringTable.vm(), false) == 0)
				{
					if (!procedure.Bj())
						x = ShiftDate(procedure.DateValue1, direction, action.g, action.G, action.I);
				}
				else if (Operators.CompareString(baseDateKind, StringTable.vN(), false) == 0)
				{
					if (!procedure.IsColumn02Null())
						x = ShiftDate(procedure.DateValue4, direction, action.g, action.G, action.I);
				}
				else if (Operators.CompareString(baseDateKind, StringTable.vn(), false) == 0)
				{
					if (!procedure.Bl())
						x = ShiftDate(procedure.DateValue3, direction, action.g, action.G, action.I);
				}
				else if (Operators.CompareString(baseDateKind, StringTable.vO(), false) == 0)
				{
					if (!procedure.IsColumn04Null())
						x = ShiftDate(procedure.DateValue6, direction, action.g, action.G, action.I);
				}
				else if (Operators.CompareString(baseDateKind, StringTable.vo(), false) == 0)
				{
					if (!procedure.Bk())
						x = ShiftDate(procedure.DateValue2, direction, action.g, action.G, action.I);
				}
				else if (Operators.CompareString(baseDateKind, StringTable.vP(), false) == 0)
				{
					// Only this branch also rejects an empty DateValue5, so a stored 1900-01-01 is
					// not shifted into a real-looking date.
					if (!procedure.IsColumn03Null() && !IsEmptyDate(procedure.DateValue5))
						x = ShiftDate(procedure.DateValue5, direction, action.g, action.G, action.I);
				}
				// Fallback for a base date that was missing or unmatched. A null base column with
				// a planned date P returns P; with no planned date the result stays MinValue,
				// which callers treat as empty.
				if (DateTime.Compare(x, DateTime.MinValue) == 0 && !IsEmptyDate(plannedDate))
					x = plannedDate;
				result = x;
			}
			return result;
		}

		/// <summary>
		/// Treats both DateTime.MinValue and midnight on 1 January 1900 as empty. Comparison is on
		/// the full value, so 1900-01-01 00:00:01 counts as a real date.
		/// </summary>
		private static bool IsEmptyDate(DateTime date)
		{
			bool result;
			if (DateTime.Compare(date, DateTime.MinValue) == 0)
				result = true;
			else
			{
				DateTime t = new DateTime(1900, 1, 1);
				if (DateTime.Compare(date, t) == 0)
					result = true;
				else result = false;
			}
			return result;
		}

		/// <summary>
		/// Takes only actions with D nonzero and v() false, and dates them from procedure dates
		/// with no planned-date fallback. Actions with an empty date are skipped. Each appointment
		/// gets task status 1, the user as author and assignee, and history JSON built from the
		/// user. All are saved in one CreateAppointments call. An empty result still calls it, and
		/// nothing is written.
		/// </summary>
		public static void CreateAppointmentsForRows(ManagerProcedureDataSet.ManagerProcedureRow procedure, List<ActionSet.ContactPerson> actions, User user, IDbTransaction transaction = null)
		{
			List<Appointment> list = new List<Appointment>();
			foreach (ActionSet.ContactPerson item in actions)
				if (item.D != 0 && !item.v())
				{
					DateTime date = CalculateAppointmentDate(procedure, item, DateTime.MinValue);
					if (!IsEmptyDate(date))
						list.Add(new Appointment
						{
							AuthorID = user.Id,
							Description = item.d,
							ShortDescription = item.b,
							ManProcID = procedure.IdentifierValue4,
							DebtorID = procedure.B,
							Notes = string.Empty,
							LawText = item.C,
							Done = false,
							Type = 1,
							Debtor = procedure.e,
							Tag = item.c,
							Priority = 0,
							RefID = item.A,
							AppointmentDate = date,
							Casenumber = procedure.G,
							TaskStatus = 1,
							AssigneeId = user.Id,
							Histories = TaskHistoryBuilder.BuildHistoryJson(user)
						});
				}
			CreateAppointments(list, transaction);
		}

		/// <summary>
		/// Fills with SecondaryCommand as it stands, with no filter and no explicit transaction,
		/// and returns the raw data set without mapping.
		/// </summary>
		public static AppointmentDataSet LoadAllData()
		{
			TaskDataAdapter adapter = null;
			try
			{
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.Fill(appointments);
				return appointments;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vp(), ex);
			}
		}

		/// <summary>
		/// Turns the types into a filter appended to SecondaryCommand's text. A null or empty
		/// sequence appends nothing, so every row is loaded. Rows are mapped and sorted by
		/// BuildAppointmentList.
		/// </summary>
		public static List<Appointment> LoadAppointmentsByTypes(IEnumerable<AppointmentType> types)
		{
			TaskDataAdapter adapter = null;
			List<string> list = new List<string>();
			if (types != null)
				list = types.Select((AppointmentType x) => (int)x).Select((int x) => x.ToString()).ToList();
			string str = string.Empty;
			if (list.Count > 0)
			{
				str = string.Join(StringTable.LocalText487(), list.ToArray());
				str = string.Format(StringTable.vQ(), str);
			}
			try
			{
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				if (!string.IsNullOrEmpty(str))
					adapter.DataAdapter.SelectCommand.CommandText += str;
				adapter.DataAdapter.Fill(appointments);
				return BuildAppointmentList(appointments);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vq(), ex);
			}
		}

		/// <summary>
		/// Loads rows by period, using the from and to values as parameters of
		/// SelectByPeriodCommand. Opens a ReadCommitted transaction when none is given. After the
		/// fill, all mapping works on in-memory rows. A row tied to a procedure missing from the
		/// supplied set is dropped; a row with no procedure link is kept with an empty case number
		/// and no Debtor. The result is sorted by AppointmentDate.
		/// </summary>
		public static List<Appointment> LoadAppointmentsInRange(DateTime fromDate, DateTime toDate, ManagerProcedureDataSet procedures, IDbTransaction transaction = null)
		{
			List<Appointment> result = new List<Appointment>();
			try
			{
				TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.SelectByPeriodCommand;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VS(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(fromDate)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.Vs(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(toDate)));
				adapter.DataAdapter.Fill(appointments);
				adapter.DataAdapter.SelectCommand.Transaction.Commit();
				if (appointments != null)
				{
					List<Appointment> list = new List<Appointment>();
					foreach (AppointmentDataSet.AppointmentRow row in appointments.A)
					{
						ManagerProcedureDataSet.ManagerProcedureRow procedure = null;
						string text = string.Empty;
						// row.o() decides whether the row carries a procedure link in B; when it
						// is false, the procedure must be found in the supplied set.
						if (!row.o())
						{
							// Linear search of procedures.A for every row, so the cost grows as
							// rows times procedures.
							procedure = procedures.A.FirstOrDefault((ManagerProcedureDataSet.ManagerProcedureRow candidate) => candidate.IdentifierValue4 == row.B);
							if (procedure == null)
								continue;
							text = procedure.G;
						}

						Appointment appointment = new Appointment();
						appointment.ID = row.A;
						appointment.AuthorID = row.a;
						appointment.DebtorID = row.b;
						appointment.Done = row.e;
						appointment.Type = row.F;
						appointment.AppointmentDate = row.C;
						appointment.ShortDescription = row.c;
						appointment.Description = row.D;
						appointment.LawText = row.E;
						appointment.Notes = row.d;
						appointment.Tag = row.H;
						appointment.Priority = row.g;
						appointment.GoogleEventId = row.h;
						appointment.SendToGoogleCalendar = row.I;
						appointment.IsUnread = row.j;
						appointment.Url = row.k;
						appointment.Address = row.K;
						appointment.TaskStatus = row.M;
						appointment.AssigneeId = row.N;
						appointment.Histories = row.m;
						appointment.Casenumber = text;
						if (!row.w())
						{
							appointment.RefID = row.f;
						}
						if (!row.o())
						{
							appointment.ManProcID = row.B;
						}
						if (!row.ac())
						{
							appointment.AppointmentEndDate = row.i;
						}
						if (!row.ah())
						{
							appointment.HearingPlace = row.L;
						}
						// Debtor, ProcedureType and Casenumber come from the matched procedure
						// here, not from row.G, so unlinked rows leave Debtor unset.
						if (procedure != null)
						{
							appointment.Debtor = procedure.e;
							appointment.ProcedureType = procedure.E;
							appointment.Casenumber = procedure.G;
						}
						list.Add(appointment);
					}
					// OrderBy is a stable sort, so appointments with equal dates keep the order in
					// which the query returned them.
					result = (from item in list
							  orderby item.AppointmentDate
							  select item).ToList();
				}
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vR(), ex);
			}
			return result;
		}

		/// <summary>
		/// Builds the month's range from the first day at 00:00:00 to the last day at 23:59:59. For
		/// February in a leap year, DaysInMonth gives 29. Both DateTime constructors run before the
		/// try, so an invalid month or year throws ArgumentOutOfRangeException unwrapped.
		/// </summary>
		public static List<Appointment> LoadAppointmentsForMonth(int month, int year, ManagerProcedureDataSet procedures, IDbTransaction transaction = null)
		{
			DateTime begin = new DateTime(year, month, 1);
			DateTime end = new DateTime(year, month, DateTime.DaysInMonth(year, month), 23, 59, 59);
			try
			{
				return LoadAppointmentsInRange(begin, end, procedures, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vr(), ex);
			}
		}

		/// <summary>
		/// Loads the day's tasks and fills in procedure data from every loaded booking. The day is
		/// formatted straight into the select text, not passed as a parameter. Unlike
		/// LoadAppointmentsInRange, a task whose procedure is missing or not loaded is kept,
		/// without procedure data.
		/// </summary>
		public static List<Appointment> LoadAppointmentsForDay(DateTime day, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = null;
			// Bookings are loaded before the try, so a failure there is not wrapped in
			// DataAccessException.
			ManagerProcedureDataSet procedures = ProcedureService.LoadBookings(true, null);
			List<Appointment> result = new List<Appointment>();
			try
			{
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.SelectCommand.Connection = adapter.Connection;
				adapter.DataAdapter.SelectCommand.CommandText += string.Format(StringTable.vS(), day);
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Fill(appointments);
				// Commits only a transaction it opened itself; a transaction from the caller is
				// left for the caller to finish.
				if (transaction == null)
					adapter.Transaction.Commit();
				if (appointments != null)
				{
					List<Appointment> list = new List<Appointment>();
					foreach (AppointmentDataSet.AppointmentRow row in appointments.A)
					{
						// The procedure lookup runs only when row.o() is false; otherwise
						// procedure stays null and the case number below is empty.
						ManagerProcedureDataSet.ManagerProcedureRow procedure = row.o() ? null : procedures.A.FirstOrDefault((ManagerProcedureDataSet.ManagerProcedureRow candidate) => candidate.IdentifierValue4 == row.B);
						Appointment appointment = new Appointment();
						if (!row.o())
							appointment.ManProcID = row.B;
						appointment.DebtorID = row.b;
						appointment.Done = row.e;
						appointment.Type = row.F;
						if (procedure != null)
							appointment.ProcedureType = procedure.E;
						appointment.AppointmentDate = row.C;
						appointment.ShortDescription = row.c;
						appointment.Description = row.D;
						appointment.LawText = row.E;
						// Debtor comes from the stored row here, unlike LoadAppointmentsInRange,
						// which takes it from the procedure.
						appointment.Debtor = row.G;
						appointment.RefID = row.f;
						appointment.Notes = row.d;
						appointment.Tag = row.H;
						appointment.Priority = row.g;
						appointment.GoogleEventId = row.h;
						appointment.SendToGoogleCalendar = row.I;
						appointment.IsUnread = row.j;
						appointment.Url = row.k;
						appointment.Address = row.K;
						appointment.Casenumber = procedure != null ? procedure.G : string.Empty;
						appointment.Histories = row.m;
						appointment.AuthorID = row.a;
						appointment.AssigneeId = row.N;
						appointment.ID = row.A;
						appointment.TaskStatus = row.M;
						// UpdatedDate is copied without the row.ad() check that
						// BuildAppointmentList applies first.
						appointment.UpdatedDate = row.J;
						if (!row.ah())
						{
							appointment.HearingPlace = row.L;
						}
						if (!row.ac())
						{
							appointment.AppointmentEndDate = row.i;
						}
						list.Add(appointment);
					}
					result = (from item in list
							  orderby item.AppointmentDate
							  select item).ToList();
				}
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.vr(), ex);
			}
			return result;
		}

		/// <summary>
		/// Shifts a base date. Direction equal to StringTable.vs() (binary comparison) gives sign
		/// -1; anything else, including empty, moves forward. Months apply first via AddMonths,
		/// which clamps the day, so the 31st plus one month lands on the 30th of a 30-day month.
		/// Days then apply, either as working days through PeriodCalendar or as calendar days.
		/// Checked multiplication throws OverflowException on overflow.
		/// </summary>
		private static DateTime ShiftDate(DateTime baseDate, string direction, int months, int days, bool workingDays)
		{
			int sign = 1;
			DateTime dateTime = baseDate;
			// A new PeriodCalendar is built on every call from the active folder of AppConfig.k(),
			// so working-day rules follow that folder.
			PeriodCalendar calendar = new PeriodCalendar(AppConfig.k().ActiveFolder());
			if (Operators.CompareString(direction, StringTable.vs(), false) == 0)
				sign = -1;
			// Zero or negative month counts are ignored; only the direction string makes a shift
			// run backward.
			if (months > 0)
				dateTime = dateTime.AddMonths(checked(months * sign));
			if (workingDays)
			{
				// Backward working-day shifts pass days multiplied by sign to SubtractDays;
				// forward shifts pass the plain days to AddDays2.
				if (sign < 0)
					dateTime = calendar.SubtractDays(dateTime, checked(days * sign));
				else dateTime = calendar.AddDays2(dateTime, days);
			}
			else dateTime = dateTime.AddDays(checked(days * sign));
			return dateTime;
		}

		/// <summary>
		/// Deletes by id with DeleteByIdCommand and commits. The ExecuteNonQuery count is not read,
		/// so the method returns true even when no row matched. Any failure rolls back and is
		/// wrapped.
		/// </summary>
		public static bool DeleteAppointment(Guid id, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.DeleteCommand = adapter.DeleteByIdCommand;
				adapter.DataAdapter.DeleteCommand.Connection = adapter.Connection;
				adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.DeleteCommand, StringTable.vT(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
				return true;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.vt(), ex);
			}
		}

		/// <summary>
		/// Same pattern as DeleteAppointment, except that DeleteByActionIdCommand removes rows
		/// matching both the procedure id and the action id.
		/// </summary>
		public static bool DeleteAppointmentLink(Guid procedureId, Guid actionId, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.DeleteCommand = adapter.DeleteByActionIdCommand;
				adapter.DataAdapter.DeleteCommand.Connection = adapter.Connection;
				adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.DeleteCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.DeleteCommand, StringTable.vU(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(actionId)));
				adapter.DataAdapter.DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
				return true;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.vt(), ex);
			}
		}

		/// <summary>
		/// Reloads the row by id, returning Guid.Empty when it is gone. Each field is written
		/// through SetRowValue by StringTable column key, with values passed as text and a
		/// RecordHelper.h kind. The modified rows are then sent through UpdateCommand in a new
		/// ReadCommitted transaction, which is committed. Returns the appointment's own id.
		/// </summary>
		public static Guid UpdateAppointment(Appointment appointment)
		{
			TaskDataAdapter adapter = null;
			try
			{
				AppointmentDataSet appointments = FetchDataById(appointment.ID, null);
				if (appointments.A.n == 0)
				{
					return Guid.Empty;
				}
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vu(), appointment.AuthorID.ToString(), RecordHelper.h.e);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vV(), appointment.DebtorID.ToString(), RecordHelper.h.e);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vv(), appointment.AppointmentDate.ToString(), RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vW(), appointment.ShortDescription, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vw(), appointment.Description, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vX(), appointment.Done.ToString(), RecordHelper.h.D);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vx(), appointment.LawText, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vY(), appointment.Notes, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vy(), appointment.Type.ToString(), RecordHelper.h.A);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vZ(), appointment.Debtor, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vz(), appointment.RefID.ToString(), RecordHelper.h.e);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.WA(), appointment.ID.ToString(), RecordHelper.h.e);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.Wa(), appointment.GoogleEventId, RecordHelper.h.c);
				// The end date is written unconditionally here, whereas AddAppointmentRow skips an
				// end earlier than the start.
				RecordHelper.SetRowValue(appointments.A[0], StringTable.WB(), appointment.AppointmentEndDate.ToString(), RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.Wb(), appointment.SendToGoogleCalendar.ToString(), RecordHelper.h.D);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.WC(), appointment.UpdatedDate.ToString(), RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.Wc(), appointment.IsUnread.ToString(), RecordHelper.h.D);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.WD(), appointment.Address, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.Wd(), appointment.Url, RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.WE(), appointment.AssigneeId.ToString(), RecordHelper.h.e);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.We(), appointment.TaskStatus.ToString(), RecordHelper.h.A);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.WF(), appointment.Histories, RecordHelper.h.c);
				// A null ManProcID is written as null, so an update can also remove the procedure
				// link.
				if (appointment.ManProcID.HasValue)
					RecordHelper.SetRowValue(appointments.A[0], StringTable.CachedString747(), appointment.ManProcID.Value.ToString(), RecordHelper.h.e);
				else
					RecordHelper.SetRowValue(appointments.A[0], StringTable.CachedString747(), null, RecordHelper.h.e);
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				// The id parameter is added to UpdateCommand alongside whatever the adapter
				// already binds, tying the update to this appointment.
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.vT(), appointment.ID);
				adapter.DataAdapter.Update(appointments.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
				return appointment.ID;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.vI(), ex);
			}
		}

		/// <summary>
		/// Writes value into the column keyed by StringTable.Wc(), the same key UpdateAppointment
		/// fills from IsUnread. It then runs UpdateIsReadCommand with value and id parameters
		/// inside its own committed transaction.
		/// </summary>
		public static void UpdateGoogleSyncFlag(Guid id, bool value)
		{
			TaskDataAdapter adapter = null;
			try
			{
				AppointmentDataSet appointments = FetchDataById(id, null);
				// An id that no longer exists returns silently without opening a transaction.
				if (appointments.A.n == 0)
				{
					return;
				}
				AppointmentDataSet.AppointmentRow row = appointments.A[0];
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				RecordHelper.SetRowValue(row, StringTable.Wc(), value.ToString(), RecordHelper.h.D);
				DbAdapterHelper.AddValueParameter(adapter.UpdateIsReadCommand, StringTable.Wf(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(value)));
				DbAdapterHelper.AddValueParameter(adapter.UpdateIsReadCommand, StringTable.vT(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.UpdateCommand = adapter.UpdateIsReadCommand;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(appointments.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (adapter.Transaction != null)
					adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.WG(), ex);
			}
		}

		/// <summary>
		/// Finds the appointment for the procedure and action pair. If none exists, it tries to
		/// create one from the status, logs and returns Guid.Empty when that is refused. Only the
		/// first fetched row is changed. It gets the status date when status.D is set, task status
		/// 3 or 1 by status.b, Done from status.b, and Notes from status.B. The row is updated in a
		/// new transaction and its id returned.
		/// </summary>
		public static Guid CreateOrUpdateAppointmentForStatus(Guid procedureId, Guid actionId, ReportDataSet.ReportItemRow status, User user, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				AppointmentDataSet appointments = FetchDataByPair(procedureId, actionId, null);
				if (appointments.A.n == 0)
				{
					// Creation commits through CreateAppointment's own transaction, so the
					// re-fetch below can read the new row.
					if (CreateAppointmentForStatus(procedureId, status, user, null) != Guid.Empty)
						appointments = FetchDataByPair(procedureId, actionId, null);
					else
					{
						Logger.InfoFormat(StringTable.Wg(), status.a, status.A);
						return Guid.Empty;
					}
				}
				// When status.D is false the stored date is left as it is, and only status, done
				// flag and notes change.
				if (status.D)
					RecordHelper.SetRowValue(appointments.A[0], StringTable.vv(), status.c.ToShortDateString(), RecordHelper.h.C);
				if (status.b)
					RecordHelper.SetRowValue(appointments.A[0], StringTable.We(), Conversions.ToString(3), RecordHelper.h.c);
				else RecordHelper.SetRowValue(appointments.A[0], StringTable.We(), Conversions.ToString(1), RecordHelper.h.c);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vX(), status.b.ToString(), RecordHelper.h.D);
				RecordHelper.SetRowValue(appointments.A[0], StringTable.vY(), status.B, RecordHelper.h.c);
				// The adapter created at the top is replaced here; the update runs on this fresh
				// adapter and its transaction.
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText649(), procedureId);
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.vT(), appointments.A[0].A);
				adapter.DataAdapter.Update(appointments.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
				return appointments.A[0].A;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.vI(), ex);
			}
		}

		/// <summary>
		/// Deletes nothing itself. It runs UpdateTaskAuthorCommand and then
		/// UpdateTaskAssigneeCommand, each with secondId under key WH and firstId under key Wh,
		/// with no transaction set. Returns true when either command changed at least one row.
		/// </summary>
		public static bool DeleteAppointmentPair(Guid firstId, Guid secondId)
		{
			int num = 0;
			int num2 = 0;
			try
			{
				TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				DbAdapterHelper.AddValueParameter(adapter.UpdateTaskAuthorCommand, StringTable.WH(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
				DbAdapterHelper.AddValueParameter(adapter.UpdateTaskAuthorCommand, StringTable.Wh(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
				num = adapter.UpdateTaskAuthorCommand.ExecuteNonQuery();
				DbAdapterHelper.AddValueParameter(adapter.UpdateTaskAssigneeCommand, StringTable.WH(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
				DbAdapterHelper.AddValueParameter(adapter.UpdateTaskAssigneeCommand, StringTable.Wh(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
				num2 = adapter.UpdateTaskAssigneeCommand.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.WI(), ex);
			}
			// The non-short-circuit | evaluates both counts; either being above zero gives true.
			return num > 0 | num2 > 0;
		}

		/// <summary>
		/// Loads the action by status.a and returns Guid.Empty when none exists. It also returns
		/// Guid.Empty for an action with D of 0 or v() true when status.D is false or status.H() is
		/// true. Otherwise it builds an appointment from the action and the status notes and dates
		/// it with status.c as the planned date. The procedure row supplies the debtor, and
		/// CreateAppointment saves it in its own transaction.
		/// </summary>
		private static Guid CreateAppointmentForStatus(Guid procedureId, ReportDataSet.ReportItemRow status, User user, IDbTransaction transaction = null)
		{
			ActionSet actions = ProcessRepository.GetById(status.a);
			Guid result;
			if (actions.A.i == 0)
				result = Guid.Empty;
			else if ((actions.A[0].D == 0 || actions.A[0].v()) && (!status.D || status.H()))
				result = Guid.Empty;
			else
			{
				Appointment appointment = new Appointment
				{
					AuthorID = user.Id,
					AssigneeId = user.Id,
					Description = actions.A[0].d,
					ShortDescription = actions.A[0].b,
					ManProcID = procedureId,
					Notes = status.B,
					LawText = actions.A[0].C,
					Done = false,
					Type = 1,
					RefID = actions.A[0].A,
					Tag = actions.A[0].c,
					Priority = 0,
					TaskStatus = 1
				};

				// Blanks h on the in-memory action row; CalculateAppointmentDate also treats the
				// direction as empty whenever w() is true.
				if (actions.A[0].w())
				{
					actions.A[0].h = string.Empty;
				}
				ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
				// Assumes the procedure lookup returned a row; an empty result throws here and
				// ends up wrapped by the caller.
				appointment.AppointmentDate = CalculateAppointmentDate(procedures.A[0], actions.A[0], status.c);
				appointment.DebtorID = procedures.A[0].B;
				appointment.Debtor = procedures.A[0].e;
				result = CreateAppointment(appointment, null);
			}
			return result;
		}

		/// <summary>
		/// Reads all rows for the procedure and action pair, then maps and sorts them like every
		/// list load here.
		/// </summary>
		public static List<Appointment> LoadAppointmentsByPair(Guid procedureId, Guid actionId)
		{
			return BuildAppointmentList(FetchDataByPair(procedureId, actionId, null));
		}

		/// <summary>
		/// Maps rows to Appointment objects sorted by date; an empty table returns an empty list.
		/// Procedure rows are cached by id, so each linked procedure is loaded once and supplies
		/// the case number. Optional columns are copied only after their null checks (w, n, o, ad,
		/// ac, ah, al, aj). Debtor comes from the row, and ProcedureType is not set.
		/// </summary>
		public static List<Appointment> BuildAppointmentList(AppointmentDataSet appointments)
		{
			List<Appointment> list = new List<Appointment>();
			if (appointments.A.n == 0)
				return list;
			Dictionary<Guid, ManagerProcedureDataSet.ManagerProcedureRow> dictionary = new Dictionary<Guid, ManagerProcedureDataSet.ManagerProcedureRow>();
			foreach (AppointmentDataSet.AppointmentRow row in appointments.A)
			{
				ManagerProcedureDataSet.ManagerProcedureRow procedure;
				// A procedure whose lookup returns no rows is not cached, so every later row with
				// that id loads it again and gets no case number.
				if (!row.o() && !dictionary.ContainsKey(row.B))
				{
					ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(row.B);
					if (procedures.A.au > 0)
					{
						procedure = procedures.A[0];
						dictionary.Add(procedure.IdentifierValue4, procedure);
					}
				}
				Appointment appointment = new Appointment
				{
					ID = row.A,
					DebtorID = row.b,
					Done = row.e,
					Type = row.F,
					Debtor = row.G,
					AppointmentDate = row.C,
					ShortDescription = row.c,
					Description = row.D,
					LawText = row.E,
					Notes = row.d,
					Tag = row.H,
					Priority = row.g,
					GoogleEventId = row.h,
					SendToGoogleCalendar = row.I,
					IsUnread = row.j,
					Address = row.K,
					Url = row.k
				};
				if (!row.w())
				{
					appointment.RefID = row.f;
				}
				if (!row.n())
				{
					appointment.AuthorID = row.a;
				}
				if (!row.o())
				{
					appointment.ManProcID = row.B;
					if (dictionary.ContainsKey(row.B))
					{
						appointment.Casenumber = dictionary[row.B].G;
					}
				}
				if (!row.ad())
				{
					appointment.UpdatedDate = row.J;
				}
				if (!row.ac())
				{
					appointment.AppointmentEndDate = row.i;
				}
				if (!row.ah())
				{
					appointment.HearingPlace = row.L;
				}
				if (!row.al())
				{
					appointment.AssigneeId = row.N;
				}
				if (!row.aj())
				{
					appointment.TaskStatus = row.M;
				}
				list.Add(appointment);
			}
			return (from item in list
					orderby item.AppointmentDate
					select item).ToList();
		}

		/// <summary>
		/// Selects by procedure id and action id using the adapter's InsertCommand as the select
		/// command. Opens a ReadCommitted transaction when none is given and commits after the
		/// fill. Failures roll back and are wrapped.
		/// </summary>
		private static AppointmentDataSet FetchDataByPair(Guid procedureId, Guid actionId, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				adapter.DataAdapter.SelectCommand.Connection = adapter.Connection;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), procedureId);
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vU(), actionId);
				adapter.DataAdapter.Fill(appointments);
				adapter.Transaction.Commit();
				return appointments;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.Wi(), ex);
			}
		}

		/// <summary>
		/// Same pattern as FetchDataByPair with SelectCommand and a single id parameter; a missing
		/// id yields an empty table rather than an error.
		/// </summary>
		public static AppointmentDataSet FetchDataById(Guid id, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				adapter.DataAdapter.SelectCommand.Connection = adapter.Connection;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vT(), id);
				adapter.DataAdapter.Fill(appointments);
				adapter.Transaction.Commit();
				return appointments;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.Wi(), ex);
			}
		}

		/// <summary>
		/// Writes the appointment back into its status row. It needs a ManProcID, since Value
		/// throws when it is null, and at least one matching status row. It sets D true, date c and
		/// notes B, the same fields CreateOrUpdateAppointmentForStatus reads, then saves via
		/// UpdateActions. Any failure is wrapped in DataAccessException.
		/// </summary>
		public static void UpdateProcedureAppointment(Appointment appointment)
		{
			try
			{
				Guid procedureId = appointment.ManProcID.Value;
				Guid actionId = appointment.RefID;
				ReportDataSet actions = ActionRepository.FindAction(procedureId, actionId, null);
				ReportDataSet.ReportItemRow row = actions.A[0];
				row.D = true;
				row.c = appointment.AppointmentDate;
				row.B = appointment.Notes;
				ActionRepository.UpdateActions(actions);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.WJ(), ex);
			}
		}

		/// <summary>
		/// Recomputes dates for the procedure's type 1 appointments from the current procedure
		/// dates, ignoring planned dates. Rows whose status row is missing or has D set keep their
		/// date. A MinValue result leaves the row unchanged. Changed rows are logged with old and
		/// new date and saved together at the end.
		/// </summary>
		public static void UpdateAppointmentDates(ManagerProcedureDataSet.ManagerProcedureRow procedure, IDbTransaction transaction = null)
		{
			AppointmentDataSet appointments = FetchDataByManProc(procedure.IdentifierValue4, null);
			if (appointments.A.n != 0)
			{
				foreach (AppointmentDataSet.AppointmentRow row in appointments.A)
				{
					if (row.F != 1)
						continue;
					ReportDataSet statuses = ActionRepository.FindAction(procedure.IdentifierValue4, row.f, null);
					// A status with D set carries its own date, which
					// CreateOrUpdateAppointmentForStatus writes to the task, so it is not
					// overwritten here.
					if (statuses.A.E <= 0 || statuses.A[0].D)
						continue;
					ActionSet actions = ProcessRepository.GetById(row.f);
					DateTime t = CalculateAppointmentDate(procedure, actions.A[0], DateTime.MinValue);
					// Only MinValue is rejected here, so a computed 1900-01-01 would still be
					// written.
					if (DateTime.Compare(t, DateTime.MinValue) != 0)
					{
						Logger.DebugFormat(StringTable.Wj(), row.A, row.C, t);
						row.C = t;
					}
				}
			}
			// GetChanges returns null when no date moved, so no save is attempted.
			if (appointments.GetChanges(DataRowState.Modified) != null)
				SaveDataSetChanges(appointments, null);
		}

		/// <summary>
		/// Selects every row of one procedure using the adapter's UpdateCommand as the select
		/// command, with the same transaction and commit pattern as the other fetch helpers.
		/// </summary>
		public static AppointmentDataSet FetchDataByManProc(Guid procedureId, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				adapter.DataAdapter.SelectCommand.Connection = adapter.Connection;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), procedureId);
				adapter.DataAdapter.Fill(appointments);
				adapter.Transaction.Commit();
				return appointments;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.Wi(), ex);
			}
		}

		/// <summary>
		/// Sends only Modified rows through UpdateCommand. When there are none, an empty data set
		/// is passed so Update writes nothing, and the transaction is still committed. Failures
		/// roll back and are wrapped.
		/// </summary>
		public static void SaveDataSetChanges(AppointmentDataSet appointments, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
			try
			{
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Connection = adapter.Connection;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				AppointmentDataSet changes = (AppointmentDataSet)appointments.GetChanges(DataRowState.Modified);
				if (changes == null)
					changes = new AppointmentDataSet();
				adapter.DataAdapter.Update(changes);
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.WK(), ex);
			}
		}

		/// <summary>
		/// Sets the flag on all rows with one command, outside any transaction, and discards the
		/// affected-row count.
		/// </summary>
		public static void SetAllGoogleFlags(bool value)
		{
			try
			{
				TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				DbAdapterHelper.AddValueParameter(adapter.UpdateSendToGoogleCalendarAllCommand, StringTable.Wk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(value)));
				adapter.UpdateSendToGoogleCalendarAllCommand.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.WL(), ex);
			}
		}

		/// <summary>
		/// Picks a loader from which arguments are set. Procedure and from date use
		/// FetchDataForPeriod; procedure alone uses FetchDataByManProc. A from date alone uses
		/// FetchDataByDateRange, and neither loads everything. A fromDate of MinValue means no
		/// period, and toDate is never tested; for example, an empty Guid with MinValue returns
		/// LoadAllData().
		/// </summary>
		public static AppointmentDataSet LoadDataForRange(DateTime fromDate, DateTime toDate, Guid procedureId = default(Guid), IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = null;
			try
			{
				if (!(procedureId == default(Guid)) && DateTime.Compare(fromDate, DateTime.MinValue) != 0)
					return FetchDataForPeriod(procedureId, fromDate, toDate, null);
				if (!(procedureId == default(Guid)) && DateTime.Compare(fromDate, DateTime.MinValue) == 0)
					return FetchDataByManProc(procedureId, null);
				if (DateTime.Compare(fromDate, DateTime.MinValue) != 0)
					return FetchDataByDateRange(fromDate, toDate, null);
				if (DateTime.Compare(fromDate, DateTime.MinValue) == 0 && DateTime.Compare(fromDate, DateTime.MinValue) == 0)
					return LoadAllData();
			}
			catch (Exception ex)
			{
				if (adapter != null)
					adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.Wl(), ex);
			}
			return null;
		}

		/// <summary>
		/// Selects one procedure's rows within the period, binding procedure id, from and to as
		/// parameters and committing after the fill.
		/// </summary>
		public static AppointmentDataSet FetchDataForPeriod(Guid procedureId, DateTime fromDate, DateTime toDate, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = null;
			try
			{
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.SelectByManProcAndPeriodCommand;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VS(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(fromDate)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.Vs(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(toDate)));
				adapter.DataAdapter.Fill(appointments);
				adapter.Transaction.Commit();
				return appointments;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.Wi(), ex);
			}
		}

		/// <summary>
		/// Selects all rows within the period with SelectByPeriodCommand, the same query
		/// LoadAppointmentsInRange maps, but returns the raw data set.
		/// </summary>
		public static AppointmentDataSet FetchDataByDateRange(DateTime fromDate, DateTime toDate, IDbTransaction transaction = null)
		{
			TaskDataAdapter adapter = null;
			try
			{
				adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				AppointmentDataSet appointments = new AppointmentDataSet();
				adapter.Transaction = transaction ?? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.SelectCommand = adapter.SelectByPeriodCommand;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VS(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(fromDate)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.Vs(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(toDate)));
				adapter.DataAdapter.Fill(appointments);
				adapter.Transaction.Commit();
				return appointments;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.Wi(), ex);
			}
		}

		/// <summary>
		/// Runs the command built by CreateSelectByGuidCommand(id) as a non-query on the given
		/// transaction, without committing; errors are wrapped.
		/// </summary>
		public static void ExecuteDeleteForId(Guid id, IDbTransaction transaction)
		{
			try
			{
				TaskDataAdapter adapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
				IDbCommand dbCommand = adapter.CreateSelectByGuidCommand(id);
				dbCommand.Transaction = transaction;
				dbCommand.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.WM(), ex);
			}
		}

		/// <summary>
		/// Builds a type filter: type numbers joined with the Pf separator inside the Wm template,
		/// then wrapped by the WN condition template. ExecuteFlagUpdate sets the flag on the
		/// matching rows. A null types sequence throws inside the try and is wrapped.
		/// </summary>
		public static void UpdateTypeFlags(bool value, IEnumerable<AppointmentType> types, IDbTransaction transaction = null)
		{
			try
			{
				IEnumerable<int> source = types.Select((AppointmentType x) => (int)x);
				IEnumerable<string> values = Enumerable.Select(source, (int x) => x.ToString());
				string text = string.Format(StringTable.Wm(), string.Join(StringTable.Pf(), values));
				string text2 = string.Format(StringTable.WN(), text);
				ExecuteFlagUpdate(value, text2, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.Wn(), ex);
			}
		}

		/// <summary>
		/// Identical to UpdateTypeFlags except that the condition template is WO instead of WN.
		/// </summary>
		public static void UpdateTypeFlagsAlt(bool value, IEnumerable<AppointmentType> types, IDbTransaction transaction = null)
		{
			try
			{
				IEnumerable<int> source = types.Select((AppointmentType x) => (int)x);
				IEnumerable<string> values = Enumerable.Select(source, (int x) => x.ToString());
				string text = string.Format(StringTable.Wm(), string.Join(StringTable.Pf(), values));
				string text2 = string.Format(StringTable.WO(), text);
				ExecuteFlagUpdate(value, text2, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.Wn(), ex);
			}
		}

		/// <summary>
		/// Uses the transaction's connection when it has one, otherwise the shared connection. It
		/// formats the condition into the Wo template and binds value under Wk, the same parameter
		/// key SetAllGoogleFlags uses. The command is disposed by the using block. It enlists but
		/// never commits the transaction.
		/// </summary>
		private static void ExecuteFlagUpdate(bool value, string condition, IDbTransaction transaction = null)
		{
			IDbConnection dbConnection = null;
			dbConnection = ((transaction == null || transaction.Connection == null) ? DbConnectionManager.Connection : transaction.Connection);
			using (IDbCommand dbCommand = dbConnection.CreateCommand())
			{
				dbCommand.CommandText = string.Format(StringTable.Wo(), condition);
				DbAdapterHelper.AddValueParameter(dbCommand, StringTable.Wk(), value);
				if (transaction != null)
				{
					dbCommand.Transaction = transaction;
				}
				dbCommand.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Builds display text for an appointment from its type and debtor; only meeting and trade
		/// types get generated text.
		/// </summary>
		public class AppointmentDescriptions
		{
			/// <summary>
			/// A null debtor returns the stored description. EfrsbTrade gets trade text, and type
			/// values 25 to 28 inclusive get meeting text. For example, type 26 goes to
			/// GetMeetingDescription, while 29 keeps the stored description.
			/// </summary>
			public static string GetDescription(Appointment appointment, DebtorTable.DebtorRow debtor)
			{
				string result;
				if (debtor == null)
					result = appointment.Description;
				else
				{
					AppointmentType type = (AppointmentType)appointment.Type;
					if (type != AppointmentType.EfrsbTrade)
					{
						if (appointment.Type >= 25 && appointment.Type <= 28)
						{
							result = GetMeetingDescription(appointment, debtor);
						}
						else
						{
							result = appointment.Description;
						}
					}
					else
					{
						result = GetTradeDescription(appointment, debtor);
					}
				}
				return result;
			}

			/// <summary>
			/// The meeting is looked up by converting RefID with CommonHelpers.GuidToInt, so RefID
			/// must hold a value built that way. A null debtor gives empty text.
			/// </summary>
			public static string GetMeetingDescription(Appointment appointment, DebtorTable.DebtorRow debtor)
			{
				string result;
				if (debtor != null)
				{
					MeetingInfo meeting = EfrsbMessageStore.LoadMeetingInfo(CommonHelpers.GuidToInt(appointment.RefID), null);
					result = GetMeetingDescriptionByType(appointment, debtor, meeting);
				}
				else result = string.Empty;
				return result;
			}

			/// <summary>
			/// Returns empty text when debtor or meeting is null or the meeting type is unlisted.
			/// Creditor and Worker meetings pick one of two templates by IsAbsentForm; Committee
			/// and ParticipantsBuilding have one template each. Each template receives the debtor's
			/// display name.
			/// </summary>
			public static string GetMeetingDescriptionByType(Appointment appointment, DebtorTable.DebtorRow debtor, MeetingInfo meeting)
			{
				string text;
				if (debtor == null)
					text = string.Empty;
				else if (meeting == null)
					text = string.Empty;
				else
				{
					string debtorName = DebtorRepository.GetDebtorDisplayName(debtor);
					switch (meeting.Type)
					{
						case MeetingType.Creditor:
							if (meeting.IsAbsentForm)
								text = string.Format(StringTable.cYe(), debtorName);
							else
								text = string.Format(StringTable.cYF(), debtorName);
							break;
						case MeetingType.Committee:
							text = string.Format(StringTable.cYf(), debtorName);
							break;
						case MeetingType.Worker:
							if (meeting.IsAbsentForm)
								text = string.Format(StringTable.cYG(), debtorName);
							else
								text = string.Format(StringTable.cYg(), debtorName);
							break;
						case MeetingType.ParticipantsBuilding:
							text = string.Format(StringTable.cYH(), debtorName);
							break;
						default:
							text = string.Empty;
							break;
					}
				}
				return text;
			}

			/// <summary>
			/// Only called for EfrsbTrade after GetDescription has checked the debtor for null;
			/// fills the trade template with the debtor's display name.
			/// </summary>
			private static string GetTradeDescription(Appointment appointment, DebtorTable.DebtorRow debtor)
			{
				return string.Format(StringTable.cYh(), DebtorRepository.GetDebtorDisplayName(debtor));
			}
		}
	}
}
