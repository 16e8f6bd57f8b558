/*
 * Reads and writes creditor statement rows in the acap_statement table and the linked EfrsbDemand
 * rows, all through one connection supplied at construction. Each query method builds a
 * parameterised command through CreateCommand, which can join a caller's transaction, then runs it
 * and maps the results into model objects through the private reader and row mappers. A statement
 * saved with Add can then get a demand row from AddEfrsbDemandByStatementInfo, which stores the
 * statement id as item_id. The later EfrsbDemand reads, updates and deletes look the row up by
 * that item_id. Every query method wraps any failure in a new Exception whose message describes
 * the step and whose inner exception is the original.
 */
using GARTARO.CreditorRegistry.DataSets;
using GARTARO.CreditorRegistry.Models;
using GARTARO.DBHelpers;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using OBVEVO.SharpUtils.Actions;
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.CreditorRegistry.Data.DAO
{
	/// <summary>
	/// DAO заявлений кредитора
	/// </summary>
	class ACAPStatementDAO
	{
		/// <summary>
		/// Written as item_type when a demand row is created, and required in the item_type filter
		/// when such rows are read or deleted, so both sides must keep the same value.
		/// </summary>
		private const int EFRSB_DEMAND_ITEM_TYPE = 7; // ID типа сообщения Требования ЕФРСБ
		private const int RECEIVE_DEMAND_MESSAGE_TYPE = 25; // ID типа сообщения Сообщение о получении заявления кредитора по текущим обязательствам должника
		/// <summary>
		/// Passed as the period length to the work calendar in both the create and the update path,
		/// so the two computed date_estimated values agree.
		/// </summary>
		private const int RECEIVE_DEMAND_ESTIMATE_WORKDAYS = 5; // Количество рабочих дней на подачу сообщения о получении заявления кредитора


		/// <summary>
		/// Shared by every command this class creates. The class never opens or closes it, so the
		/// caller owns its lifetime and must have it open before any call; BeginTransaction in
		/// InsertAcapStatementDS needs that too.
		/// </summary>
		private IDbConnection _conn;

		// Список все полей для запроса select * из acap_statement
		private string[] ALL_COLUMNS = {
			"id_statement",
			"manproc_id",
			"creditor_name",
			"creditor_inn",
			"creditor_ogrn",
			"creditor_is_organization",
			"receipt_date",
			"reason_doc_name",
			"reason_doc_number",
			"reason_doc_date",
			"stated_claim_amount",
			"review_sent",
			"date_review_sent",
			"datetime_created",
			"claim_sum"
		};


		/// <summary>
		/// Rejects a null connection at once, so later methods can use _conn without checking.
		/// </summary>
		public ACAPStatementDAO(IDbConnection conn)
		{
			if (conn == null)
				throw new ArgumentNullException(nameof(conn));

			_conn = conn;
		}

		#region CRUD
		/// <summary>
		/// Проверяет, что в таблице acap_statement есть строка с указанным id_statement
		/// </summary>
		/// <param name="id">id_statement</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public bool ExistWithId(Guid id, IDbTransaction tr = null)
		{
			// COUNT(*) always yields one row, so the null and DBNull checks below are only a guard
			// for unusual provider results.
			const string sql = "SELECT COUNT(*) FROM acap_statement WHERE id_statement = @id_statement";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@id_statement", DbType.Guid, id);

					object res = cmd.ExecuteScalar();

					if (res == null || DBNull.Value.Equals(res))
						return false;

					// Convert.ToInt32 is used because providers return COUNT as different numeric
					// types, such as int or long, and a direct cast would fail on some of them.
					return Convert.ToInt32(res) > 0;
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при существования заявления кредитора по идентификатору.", ex);
			}
		}

		/// <summary>
		/// Получает информацию о заявлении кредитора по её id_statement
		/// </summary>
		/// <param name="id">id_statement</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public CreditorStatementInfo GetById(Guid id, IDbTransaction tr = null)
		{
			// The same column list drives GetAcapStatementDSByManProcId, so adding a column here
			// changes both the model read and the dataset fill.
			string columns = string.Join(", ", ALL_COLUMNS);

			string sql = $@"
SELECT {columns}
FROM acap_statement
WHERE id_statement = @id_statement";

			try
			{
				CreditorStatementInfo res = null;
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@id_statement", DbType.Guid, id);

					using (var rd = cmd.ExecuteReader())
					{
						// Only the first row is mapped; if no row matches, the method returns null
						// rather than throwing.
						if (rd.Read())
						{
							res = ReaderToCreditorStatementInfo(rd);
						}
					}
				}
				return res;
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении данных заявления кредитора по идентификатору.", ex);
			}
		}

		/// <summary>
		/// Обновляет существующую запись о заявлении кредитора в базе данных
		/// </summary>
		/// <param name="statement">Параметры заявления кредитора</param>
		/// <param name="statementId">Идентификатор заявления кредитора</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public void Update(CreditorStatementInfo statement, Guid statementId, IDbTransaction tr = null)
		{
			// Sets every column except id_statement and datetime_created, so the creation time set
			// by Add is never overwritten.
			const string sql = @"
UPDATE acap_statement SET
  manproc_id = @manproc_id,
  creditor_name = @creditor_name,
  creditor_inn = @creditor_inn,
  creditor_ogrn = @creditor_ogrn,
  creditor_is_organization = @creditor_is_organization,
  receipt_date = @receipt_date,
  reason_doc_name = @reason_doc_name,
  reason_doc_number = @reason_doc_number,
  reason_doc_date = @reason_doc_date,
  stated_claim_amount = @stated_claim_amount,
  review_sent = @review_sent,
  date_review_sent = @date_review_sent,
  claim_sum = @claim_sum
 WHERE id_statement = @id_statement";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, statement.ManProcId);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_name", DbType.String, statement.CreditorName);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_inn", DbType.String, statement.CreditorINN);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_ogrn", DbType.String, statement.CreditorOGRN);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_is_organization", DbType.Boolean, statement.CreditorIsOrganization);
					// receipt_date is passed as is, while the two nullable dates go through
					// DBValue.
					DBCommandsHelper.AddParameterWithValue(cmd, "@receipt_date", DbType.DateTime, statement.ReceiptDate);
					DBCommandsHelper.AddParameterWithValue(cmd, "@reason_doc_name", DbType.String, statement.ReasonDocName);
					DBCommandsHelper.AddParameterWithValue(cmd, "@reason_doc_number", DbType.String, statement.ReasonDocNumber);
					DBCommandsHelper.AddParameterWithValue(cmd, "@reason_doc_date", DbType.DateTime, DBValue(statement.ReasonDocDate));
					DBCommandsHelper.AddParameterWithValue(cmd, "@stated_claim_amount", DbType.Currency, statement.StatedClaimAmount);
					// The status enum is stored as a 16-bit integer; the readers cast the short
					// back to the enum, so the numeric values of the enum must stay stable.
					DBCommandsHelper.AddParameterWithValue(cmd, "@review_sent", DbType.Int16, Convert.ToInt16(statement.ReviewSent));
					DBCommandsHelper.AddParameterWithValue(cmd, "@date_review_sent", DbType.DateTime, DBValue(statement.DateReviewSent));
					DBCommandsHelper.AddParameterWithValue(cmd, "@claim_sum", DbType.Currency, statement.ClaimSum);
					// The row to change is matched on statement.Id.
					DBCommandsHelper.AddParameterWithValue(cmd, "@id_statement", DbType.Guid, statement.Id);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при обновлении данных заявления кредитора.", ex);
			}
		}


		/// <summary>
		/// Добавает новую запись о заявлении кредитора в базу данных
		/// </summary>
		/// <param name="statement">Параметры нового заявления кредитора</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public Guid Add(CreditorStatementInfo statement, IDbTransaction tr = null)
		{
			// A caller-supplied id is kept, which lets imported rows keep their identity. Only an
			// empty id is replaced, and the new id is written back into the passed object as well
			// as returned.
			if (statement.Id == Guid.Empty)
				statement.Id = Guid.NewGuid();
			const string sql = @"
INSERT INTO acap_statement (
id_statement, manproc_id, creditor_name, creditor_inn, 
creditor_ogrn, creditor_is_organization, receipt_date, reason_doc_name, 
reason_doc_number, reason_doc_date, stated_claim_amount, review_sent, 
date_review_sent, datetime_created, claim_sum
) VALUES (
@id_statement, @manproc_id, @creditor_name, @creditor_inn, 
@creditor_ogrn, @creditor_is_organization, @receipt_date, @reason_doc_name, 
@reason_doc_number, @reason_doc_date, @stated_claim_amount, @review_sent, 
@date_review_sent, @datetime_created, @claim_sum
)";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@id_statement", DbType.Guid, statement.Id);
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, statement.ManProcId);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_name", DbType.String, statement.CreditorName);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_inn", DbType.String, statement.CreditorINN);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_ogrn", DbType.String, statement.CreditorOGRN);
					DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_is_organization", DbType.Boolean, statement.CreditorIsOrganization);
					DBCommandsHelper.AddParameterWithValue(cmd, "@receipt_date", DbType.DateTime, statement.ReceiptDate);
					DBCommandsHelper.AddParameterWithValue(cmd, "@reason_doc_name", DbType.String, statement.ReasonDocName);
					DBCommandsHelper.AddParameterWithValue(cmd, "@reason_doc_number", DbType.String, statement.ReasonDocNumber);
					DBCommandsHelper.AddParameterWithValue(cmd, "@reason_doc_date", DbType.DateTime, DBValue(statement.ReasonDocDate));
					DBCommandsHelper.AddParameterWithValue(cmd, "@stated_claim_amount", DbType.Currency, statement.StatedClaimAmount);
					DBCommandsHelper.AddParameterWithValue(cmd, "@review_sent", DbType.Int16, Convert.ToInt16(statement.ReviewSent));
					DBCommandsHelper.AddParameterWithValue(cmd, "@date_review_sent", DbType.DateTime, DBValue(statement.DateReviewSent));
					// The creation time comes from the local clock at insert, not from the
					// statement object. The grid list sorts on this value, newest first.
					DBCommandsHelper.AddParameterWithValue(cmd, "@datetime_created", DbType.DateTime, DateTime.Now);
					DBCommandsHelper.AddParameterWithValue(cmd, "@claim_sum", DbType.Currency, statement.ClaimSum);
					cmd.ExecuteNonQuery();

					return statement.Id;
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при добавлении нового заявления кредитора", ex);
			}
		}

		/// <summary>
		/// Удаляет записи из таблице acap_statement по указанному id_statement
		/// </summary>
		/// <param name="id">id_statement</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public void DeleteById(Guid id, IDbTransaction tr = null)
		{
			// Removes only the statement row. Demand rows that point to it through item_id are
			// left in place unless DeleteEfrsbDemandByStatementId is called too.
			const string sql = "DELETE FROM acap_statement WHERE id_statement = @id_statement";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@id_statement", DbType.Guid, id);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при удалении заявления кредитора.", ex);
			}
		}

		#endregion CRUD

		/// <summary>
		/// Загружает информацию о процедуре
		/// </summary>
		/// <param name="manProcId">Идентификатор записи в таблице ManagerProcedure с информаций о процедуре</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public ProcedureInfo GetProcedureByManProcId(Guid manProcId, IDbTransaction tr = null)
		{
			// MS Access needs the name column in brackets because name is a reserved word there;
			// other databases get the bare name.
			string sqlNameForCurrentDb = DBCommandsHelper.IsMSAccess(_conn) ? "[name]" : "name";
			// The nested parentheses around the joins are the form MS Access requires for more
			// than one join in a query. Inner joins mean a procedure missing its manager,
			// procedure type or debtor row yields no result and the method returns null.
			string sql = $@"
SELECT 
  MP.manproc_id, D.{sqlNameForCurrentDb} as d_name, D.inn, P.shortname, 
  M.lastname, M.firstname, M.middlename,
  MP.closed
FROM ((ManagerProcedure MP
INNER JOIN Manager M ON M.manager_id = MP.manager_id)
INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id)
INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id
WHERE MP.manproc_id = @manproc_id";

			try
			{
				ProcedureInfo res = null;
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);

					using (var rd = cmd.ExecuteReader())
					{
						if (rd.Read())
						{
							res = ReaderToProcedureInfo(rd);
						}
					}
				}
				return res;
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении данных о процедуре.", ex);
			}
		}

		/// <summary>
		/// Загружает список заявлений кредиторов по процедуре
		/// </summary>
		/// <param name="manprocId">Идентификатор записи в ManagerProcedure, к которой привязан список заявлений кредиторов</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public IEnumerable<CreditorStatementSectionInfo> GetCreditorClaimStatementsForGridByManProcId(Guid manprocId, IDbTransaction tr = null)
		{
			// The LEFT JOIN keeps statements that have no demand row. If several EfrsbDemand rows
			// share a statement's id, the statement appears once per such row. is_published is
			// true only when the joined row has a message date and the receive-demand message
			// type.
			string sql = $@"
SELECT 
  S.id_statement, S.manproc_id, S.creditor_name, S.reason_doc_name,
  S.claim_sum, S.receipt_date, S.review_sent,
  (ED.message_date IS NOT NULL AND ED.message_type = {RECEIVE_DEMAND_MESSAGE_TYPE}) AS is_published
FROM acap_statement S
LEFT JOIN EfrsbDemand ED ON ED.item_id = S.id_statement
WHERE S.manproc_id = @manproc_id
ORDER BY S.datetime_created DESC, S.creditor_name";

			try
			{
				var res = new List<CreditorStatementSectionInfo>();
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

					using (var rd = cmd.ExecuteReader())
					{
						while (rd.Read())
						{
							var statement = ReaderToCreditorStatementSectionInfo(rd);
							res.Add(statement);
						}
					}
				}
				return res;
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении данных о заявлениях кредитора для раздела РТК.", ex);
			}
		}

		/// <summary>
		/// Загружает данные публикации ЕФРСБ Требования заявления кредитора
		/// </summary>
		/// <param name="idStatement">Идентификатор заявления кредитора</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public CreditorStatementEfrsbInfo GetCreditorStatementEfrsbInfo(Guid idStatement, IDbTransaction tr = null)
		{
			// Filters by item_type as well as item_id, so only demand rows created for creditor
			// statements match. If several match, only the first read is used.
			string sql = $@"
SELECT
  message_number,
  message_date
FROM EfrsbDemand
WHERE item_id = @item_id AND item_type = {EFRSB_DEMAND_ITEM_TYPE}";

			try
			{
				CreditorStatementEfrsbInfo res = null;
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@item_id", DbType.Guid, idStatement);
					using (var rd = cmd.ExecuteReader())
					{
						if (rd.Read())
						{
							res = ReaderToCreditorStatementEfrsbInfo(rd);
						}
					}
				}
				return res;
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении данных сообщения ЕФРСБ связанного с заявлением кредитора.", ex);
			}
		}

		/// <summary>
		/// Удаляет данные о публикации Требования на ЕФРСБ связанного с заявлением кредитора
		/// </summary>
		/// <param name="idStatement">Идентификатор заявления кредитора</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public void DeleteEfrsbDemandByStatementId(Guid idStatement, IDbTransaction tr = null)
		{
			// Uses the same item_id and item_type filter as GetCreditorStatementEfrsbInfo, so it
			// removes exactly the rows that method could return.
			string sql = $@"
DELETE FROM EfrsbDemand 
WHERE item_id = @item_id AND item_type = {EFRSB_DEMAND_ITEM_TYPE}";
			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@item_id", DbType.Guid, idStatement);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при удалении данных сообщения ЕФРСБ связанного с заявлением кредитора.", ex);
			}
		}

		/// <summary>
		/// Получает идентификатор должника по процедуре
		/// </summary>
		/// <param name="manProcId">Идентификатор процедуры в ManagerProcedure</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public Guid GetDebtorIdByManprocId(Guid manProcId, IDbTransaction tr = null)
		{
			// Used by AddEfrsbDemandByStatementInfo to fill debtor_id on the new demand row.
			string sql = "SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @manproc_id";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);

					object res = cmd.ExecuteScalar();

					// A missing procedure and a NULL deptor_id both lead to the exception below.
					// The catch then wraps that exception in another, so callers see two nested
					// messages.
					if (res != null && !res.Equals(DBNull.Value))
						return (Guid)res;

					throw new Exception($"Процедура с указанным идентификатором '{manProcId}' не найдена.");
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении идентификатора должника по процедуре.", ex);
			}
		}

		/// <summary>
		/// Получает список заявлений к процедуре в типизированном датасете
		/// </summary>
		/// <param name="manProcId">Идентификатор процедуры в ManagerProcedure</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public ACAPStatementDS GetAcapStatementDSByManProcId(Guid manProcId, IDbTransaction tr = null)
		{
			string columns = string.Join(", ", ALL_COLUMNS);
			string sql = $@"
SELECT {columns}
FROM acap_statement
WHERE manproc_id = @manproc_id";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);

					// A new adapter suited to the connection's provider is made on each call.
					var adapter = DBCommandsHelper.GetAdapter(_conn);
					ACAPStatementDS res = new ACAPStatementDS();

					adapter.SelectCommand = cmd;
					// The adapter names its first result table "Table" by default. This mapping
					// sends the rows into the typed acap_statement table instead of a new untyped
					// table.
					adapter.TableMappings.Add("Table", "acap_statement");
					// Fill accepts changes by default, so the returned rows are Unchanged. They
					// must be marked Added before InsertAcapStatementDS will insert them.
					adapter.Fill(res);
					return res;
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении данных о заявлениях кредитора по процедуре, для экспорта процедуры.", ex);
			}
		}

		/// <summary>
		/// Добавляет новые записи заявлений кредиторов (где строки имеют состояние Added)
		/// </summary>
		/// <param name="ds">Добавляемые данные о заявлениях</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public void InsertAcapStatementDS(ACAPStatementDS ds, IDbTransaction tr = null)
		{
			// The method opens its own ReadCommitted transaction only when the caller gave none.
			// It commits or rolls back only a transaction it opened itself, leaving a caller's
			// transaction for the caller to finish.
			var transaction = tr;
			try
			{
				if (transaction == null)
					transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted);

				foreach (var row in ds.acap_statement)
				{
					// Rows in any other state are skipped. AcceptChanges is not called afterwards,
					// so the rows stay Added and a second call would try to insert them again.
					if (row.RowState == DataRowState.Added)
					{
						var info = MapAcapStatementDSRowToCreditorStatementInfo(row);
						// Add keeps each row's own id unless it is empty, so a duplicate id
						// already in the table makes the insert fail and rolls back the whole
						// batch when the transaction is local.
						this.Add(info, transaction);
					}
				}

				if (tr == null) transaction.Commit();
			}
			catch (Exception ex)
			{
				// The transaction is null here only if BeginTransaction itself failed, so there is
				// nothing to roll back.
				if (tr == null && transaction != null)
				{
					transaction.Rollback();
				}

				throw new Exception("Произошла ошибка при добавлении записей заявления кредитора после импорта процедуры.", ex);
			}
		}

		/// <summary>
		/// Создаёт в таблице EfrsbDemand запись Требования ЕФРСБ на основе данных о заявлении кредитора
		/// </summary>
		/// <param name="statement">Данные о заявлении кредитора</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public void AddEfrsbDemandByStatementInfo(CreditorStatementInfo statement, IDbTransaction tr = null)
		{
			try
			{
				var dataSet = new EfrsbDemandDS();
				var newDemandRow = dataSet.EfrsbDemand.NewEfrsbDemandRow();
				newDemandRow.id = Guid.NewGuid();
				// Fails if the procedure has no debtor, and that error is wrapped again by this
				// method's catch.
				newDemandRow.debtor_id = GetDebtorIdByManprocId(statement.ManProcId, tr);
				newDemandRow.manager_procedure_id = statement.ManProcId;
				// Links the demand to the statement. The grid query, the demand read and delete,
				// and the date update all find it through this value.
				newDemandRow.item_id = statement.Id;
				newDemandRow.message_type = RECEIVE_DEMAND_MESSAGE_TYPE;
				newDemandRow.message_arbitral_decree_type = -1;
				// date_need_occurrence starts at the statement's receipt date, and date_estimated
				// is the calendar's result for that date over the configured number of work days.
				newDemandRow.date_need_occurrence = statement.ReceiptDate;
				// A calendar manager is built on each call from the global settings root, and
				// UpdateEfrsbDemandByStatementInfo does the same, so the two paths compute dates
				// the same way.
				var calendarManager = new WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot);
				newDemandRow.date_estimated = calendarManager.GetLastWorkDateForPeriod(statement.ReceiptDate, RECEIVE_DEMAND_ESTIMATE_WORKDAYS);
				newDemandRow.item_type = EFRSB_DEMAND_ITEM_TYPE;

				dataSet.EfrsbDemand.AddEfrsbDemandRow(newDemandRow);

				var dao = new EfrsbDemandDAO(_conn);
				// The insert joins the caller's transaction when one is given, so the demand row
				// can be saved atomically with its statement.
				dao.DoInsertCommand(dataSet, tr);
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при добавлении данных о сообщении ЕФРСБ на основе данных о заявлении кредитора.", ex);
			}
		}

		/// <summary>
		/// Обновляет даты в таблице EfrsbDemand 
		/// </summary>
		/// <param name="statement">Данные о заявлении кредитора</param>
		/// <param name="tr">Транзакция, если указана, то запрос выполняется внутри переданной транзакции</param>
		public void UpdateEfrsbDemandByStatementInfo(CreditorStatementInfo statement, IDbTransaction tr = null)
		{
			// Matches on item_id and manager_procedure_id, not item_type. If the statement's
			// ManProcId has changed since the demand row was created, no row matches and nothing
			// is updated.
			string sql = @"
UPDATE EfrsbDemand SET
  date_need_occurrence = @date_need_occurrence,
  date_estimated = @date_estimated
WHERE item_id = @item_id AND manager_procedure_id = @manproc_id";

			try
			{
				using (var cmd = CreateCommand(sql, tr))
				{
					DBCommandsHelper.AddParameterWithValue(cmd, "@date_need_occurrence", DbType.DateTime, statement.ReceiptDate);

					var calendarManager = new WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot);
					// Recomputed from the current receipt date, so changing ReceiptDate on the
					// statement moves both demand dates when this method is called.
					var estimatedDate = calendarManager.GetLastWorkDateForPeriod(statement.ReceiptDate, RECEIVE_DEMAND_ESTIMATE_WORKDAYS);

					DBCommandsHelper.AddParameterWithValue(cmd, "@date_estimated", DbType.DateTime, estimatedDate);
					DBCommandsHelper.AddParameterWithValue(cmd, "@item_id", DbType.Guid, statement.Id);
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, statement.ManProcId);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при обновлении дат в данных сообщения ЕФРСБ.", ex);
			}
		}
		#region Private methods

		/// <summary>
		/// Преобразует строку из <param name="reader">DataReader</param> в объект CreditorStatementInfo
		/// </summary>
		/// <param name="reader">DataReader</param>
		private CreditorStatementInfo ReaderToCreditorStatementInfo(IDataReader reader)
		{
			var res = new CreditorStatementInfo
			{
				Id = DBCommandsHelper.ReadOrDefault<Guid>(reader, "id_statement"),
				ManProcId = DBCommandsHelper.ReadOrDefault<Guid>(reader, "manproc_id"),
				CreditorName = DBCommandsHelper.ReadOrDefault<string>(reader, "creditor_name"),
				CreditorINN = DBCommandsHelper.ReadOrDefault<string>(reader, "creditor_inn"),
				CreditorOGRN = DBCommandsHelper.ReadOrDefault<string>(reader, "creditor_ogrn"),
				CreditorIsOrganization = DBCommandsHelper.ReadOrDefault<bool>(reader, "creditor_is_organization"),
				ReceiptDate = DBCommandsHelper.ReadOrDefault<DateTime>(reader, "receipt_date"),
				ReasonDocName = DBCommandsHelper.ReadOrDefault<string>(reader, "reason_doc_name"),
				ReasonDocNumber = DBCommandsHelper.ReadOrDefault<string>(reader, "reason_doc_number"),
				ReasonDocDate = DBCommandsHelper.ReadOrDefault<DateTime?>(reader, "reason_doc_date"),
				StatedClaimAmount = DBCommandsHelper.ReadOrDefault<decimal>(reader, "stated_claim_amount")
			};

			// review_sent is read as a short and cast to the status enum, mirroring the
			// Convert.ToInt16 used when writing it.
			short reviewSend = DBCommandsHelper.ReadOrDefault<short>(reader, "review_sent");
			res.ReviewSent = (OBVEVO.Domain.Registry.ReviewSentStatuses)reviewSend;
			res.DateReviewSent = DBCommandsHelper.ReadOrDefault<DateTime?>(reader, "date_review_sent");
			// DateTimeCreated is filled here but never written by Update, so it always holds the
			// value Add stored.
			res.DateTimeCreated = DBCommandsHelper.ReadOrDefault<DateTime>(reader, "datetime_created");
			res.ClaimSum = DBCommandsHelper.ReadOrDefault<decimal>(reader, "claim_sum");

			return res;
		}

		/// <summary>
		/// Преобразует строку из <param name="reader">DataReader</param> в объект ProcedureInfo
		/// </summary>
		/// <param name="reader">DataReader</param>
		private ProcedureInfo ReaderToProcedureInfo(IDataReader reader)
		{
			var res = new ProcedureInfo();

			res.ManprocId = DBCommandsHelper.ReadOrDefault<Guid>(reader, "manproc_id");
			res.DebtorName = DBCommandsHelper.ReadOrDefault<string>(reader, "d_name", string.Empty);
			res.DebtorINN = DBCommandsHelper.ReadOrDefault<string>(reader, "inn", string.Empty);
			res.ProcedureTypeName = DBCommandsHelper.ReadOrDefault<string>(reader, "shortname", string.Empty);
			string lastname = DBCommandsHelper.ReadOrDefault<string>(reader, "lastname", string.Empty);
			string firstname = DBCommandsHelper.ReadOrDefault<string>(reader, "firstname", string.Empty);
			// Only the first letter of the first and middle names is kept. For example, lastname
			// "Doe", firstname "Anna" and middlename "Lee" give "Doe A.L.", and an empty middle
			// name gives "Doe A..".
			firstname = (firstname.Length > 0) ? firstname[0].ToString() : string.Empty;
			string middlename = DBCommandsHelper.ReadOrDefault<string>(reader, "middlename", string.Empty);
			middlename = (middlename.Length > 0) ? middlename[0].ToString() : string.Empty;
			res.ManagerName = lastname + " " + firstname + "." + middlename + ".";
			res.IsClosed = DBCommandsHelper.ReadOrDefault<bool>(reader, "closed");

			return res;
		}

		/// <summary>
		/// Преобразует строку из <param name="reader">DataReader</param> в объект CreditorStatementSectionInfo
		/// </summary>
		/// <param name="reader">DataReader</param>
		private CreditorStatementSectionInfo ReaderToCreditorStatementSectionInfo(IDataReader reader)
		{
			// Used below as the value a numeric is_published must equal to count as published.
			const int EFRSB_NEW_MESSAGE_TYPE = -1;

			var res = new CreditorStatementSectionInfo();

			res.Id = DBCommandsHelper.ReadOrDefault<Guid>(reader, "id_statement");
			res.ManProcId = DBCommandsHelper.ReadOrDefault<Guid>(reader, "manproc_id");
			res.CreditorName = DBCommandsHelper.ReadOrDefault<string>(reader, "creditor_name");
			res.ReasonDocName = DBCommandsHelper.ReadOrDefault<string>(reader, "reason_doc_name");
			res.ClaimSum = DBCommandsHelper.ReadOrDefault<decimal>(reader, "claim_sum");
			res.ReceiptDate = DBCommandsHelper.ReadOrDefault<DateTime>(reader, "receipt_date");

			short reviewSend = DBCommandsHelper.ReadOrDefault<short>(reader, "review_sent");
			res.ReviewSent = (OBVEVO.Domain.Registry.ReviewSentStatuses)reviewSend;

			// Defaults to not published, which also covers a NULL is_published.
			res.IsReceiveClaimEfrsbMessagePublished = false;
			int isPublishedNum = reader.GetOrdinal("is_published");
			if (!reader.IsDBNull(isPublishedNum))
			{
				object val = reader.GetValue(isPublishedNum);
				// Providers differ in how they return the boolean expression: some give a bool,
				// others a number.
				if (val is bool)
				{
					res.IsReceiveClaimEfrsbMessagePublished = (bool)val;
				}
				else
				{
					int received = EFRSB_NEW_MESSAGE_TYPE;
					try
					{
						int valInt = Convert.ToInt32(val);
						// A numeric value counts as published only when it equals -1; any other
						// number, including 1, gives false.
						res.IsReceiveClaimEfrsbMessagePublished = (valInt == received);
					}
					catch (FormatException)
					{ }
				}
			}

			return res;
		}

		/// <summary>
		/// Преобразует строку из <param name="reader">DataReader</param> в объект CreditorStatementEfrsbInfo
		/// </summary>
		/// <param name="reader">DataReader</param>
		private CreditorStatementEfrsbInfo ReaderToCreditorStatementEfrsbInfo(IDataReader reader)
		{
			var res = new CreditorStatementEfrsbInfo
			{
				MessageNumber = DBCommandsHelper.ReadOrDefault<string>(reader, "message_number"),
				PublicationDate = DBCommandsHelper.ReadOrDefault<DateTime?>(reader, "message_date"),
			};

			return res;
		}

		/// <summary>
		/// Преобразует строку из <param name="row">ACAPStatementDS.acap_statementRow</param> в объект CreditorStatementInfo
		/// </summary>
		/// <param name="row">ACAPStatementDS.acap_statementRow</param>
		private CreditorStatementInfo MapAcapStatementDSRowToCreditorStatementInfo(ACAPStatementDS.acap_statementRow row)
		{
			var res = new CreditorStatementInfo();

			res.Id = row.id_statement;
			res.ManProcId = row.manproc_id;
			res.CreditorName = row.creditor_name;
			res.CreditorINN = row.creditor_inn;
			res.CreditorOGRN = row.creditor_ogrn;
			res.ReceiptDate = row.receipt_date;
			res.ReasonDocName = row.reason_doc_name;
			res.ReasonDocNumber = row.reason_doc_number;
			res.CreditorIsOrganization = row.creditor_is_organization;

			// The typed row throws on reading a NULL column, so each nullable column is checked
			// first and its model property is left unset when the value is NULL.
			if (!row.Isreason_doc_dateNull())
				res.ReasonDocDate = row.reason_doc_date;

			// claim_sum, receipt_date and the other columns read without a null check will throw
			// if the dataset row holds NULL in them.
			res.ClaimSum = row.claim_sum;

			if (!row.Isstated_claim_amountNull())
				res.StatedClaimAmount = row.stated_claim_amount;

			// review_sent is cast straight to the status enum, the same conversion the data reader
			// path uses.
			res.ReviewSent = (OBVEVO.Domain.Registry.ReviewSentStatuses)row.review_sent;
			if (!row.Isdate_review_sentNull())
				res.DateReviewSent = row.date_review_sent;

			// The imported creation time is mapped here, but Add ignores it and stores the current
			// time instead.
			res.DateTimeCreated = row.datetime_created;

			return res;
		}

		/// <summary>
		/// Used only for the two nullable date parameters, reason_doc_date and date_review_sent, in
		/// Add and Update.
		/// </summary>
		private object DBValue(object value)
		{
			return DBCommandsHelper.DbValue(value);
		}

		private IDbCommand CreateCommand(string sql, IDbTransaction tr = null)
		{
			IDbCommand cmd = _conn.CreateCommand();
			cmd.CommandText = sql;
			// The caller's transaction, or null, is always assigned. Providers such as SqlClient
			// reject a command that lacks the pending transaction on its connection, so every
			// command in a transactional call must go through this method.
			cmd.Transaction = tr;
			return cmd;
		}
		#endregion Private methods
	}
}
