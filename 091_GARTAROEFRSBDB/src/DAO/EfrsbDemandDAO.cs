/*
 * Reads and writes rows of the EfrsbDemand table and loads them into a typed EfrsbDemandDS. Each
 * select builds a fresh parameterized command, binds it to the caller's transaction when one is
 * given, and fills either the caller's dataset or a new one, so results of several selects can be
 * gathered in one dataset. Insert and update save only dataset rows in Added or Modified state,
 * with parameters that take their values from row columns. The delete and move methods run one
 * statement straight against the table and leave any loaded dataset as it is. Every method except
 * the constructor logs a failure and rethrows it wrapped in an Exception with a fixed message.
 */
using GARTARO.DBHelpers;
using System;
using System.Data;
using GARTARO.EFRSB.DB.Datasets;
using System.Text;
using System.Linq;

namespace GARTARO.EFRSB.DB.DAO
{
	/// <summary>
	/// Потребности от EFRSB
	/// </summary>
	public class EfrsbDemandDAO : BaseDAO
	{
		/// <summary>
		/// Used in the table mapping set by the constructor and in every error message except the
		/// one in MoveDemandOnAnotherItem, which spells the table name out.
		/// </summary>
		public const string TABLE_NAME = "EfrsbDemand";
		private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(EfrsbDemandDAO));

		/// <summary>
		/// Columns and placeholders are listed in the same order, and AddInsertParamsInCommand adds
		/// parameters in that order too, so a new column has to be added in all three places.
		/// </summary>
		private const string INSERT_COMMAND_TEXT = "INSERT INTO EfrsbDemand (id, manager_procedure_id, item_id, debtor_id, message_number, message_date, message_efrsb_identity, message_type, message_arbitral_decree_type, date_need_occurrence, date_estimated, item_type) VALUES (@id, @manager_procedure_id, @item_id, @debtor_id, @message_number, @message_date, @message_efrsb_identity, @message_type, @message_arbitral_decree_type, @date_need_occurrence, @date_estimated, @item_type)";

		private const string SELECT_BY_MANPROCID_COMMAND_TEXT = "SELECT * FROM EfrsbDemand WHERE manager_procedure_id=@manager_procedure_id";

		private const string SELECT_BY_MANPROCID_AND_MESSAGETYPE_COMMAND_TEXT = "SELECT * FROM EfrsbDemand WHERE manager_procedure_id=@manager_procedure_id AND message_type=@message_type";
		private const string SELECT_BY_MANPROCID_AND_ARBITRALDECREETYPE_TEXT = "SELECT * FROM EfrsbDemand WHERE manager_procedure_id=@manager_procedure_id AND message_arbitral_decree_type=@message_arbitral_decree_type";

		private const string SELECT_BY_MANPROCID_ITEMID_AND_MESSAGETYPE_COMMAND_TEXT = "SELECT * FROM EfrsbDemand WHERE manager_procedure_id=@manager_procedure_id AND item_id=@item_id AND message_type=@message_type";

		private const string SELECT_BY_MANPROCID_ITEMID_AND_ITEMTYPE_COMMAND_TEXT = "SELECT * FROM EfrsbDemand WHERE manager_procedure_id=@manager_procedure_id AND item_id=@item_id AND item_type=@item_type";

		private const string UPDATE_COMMAND_TEXT = "UPDATE EfrsbDemand SET "
			+ "manager_procedure_id=@manager_procedure_id, "
			+ "item_id=@item_id, "
			+ "debtor_id=@debtor_id, "
			+ "message_number=@message_number, "
			+ "message_date=@message_date, "
			+ "message_efrsb_identity=@message_efrsb_identity, "
			+ "message_type=@message_type, "
			+ "message_arbitral_decree_type=@message_arbitral_decree_type,"
			+ "date_need_occurrence=@date_need_occurrence, "
			+ "date_estimated=@date_estimated, "
			+ "item_type=@item_type "
			+ "WHERE id=@id";

		private const string DELETE_ALL_BY_MANPROCID_COMMAND_TEXT = "DELETE FROM EfrsbDemand WHERE manager_procedure_id=@manager_procedure_id";

		private const string DELETE_ALL_BY_ITEMID_AND_MANPROCID_COMMAND_TEXT = "DELETE FROM EfrsbDemand WHERE item_id=@item_id AND manager_procedure_id=@manager_procedure_id";
		
		private const string DELETE_ALL_COMPLETE_MESSAGES_BY_MANPROCID_COMMAND_TEXT = "DELETE FROM EfrsbDemand WHERE manager_procedure_id=@manproc_id AND (message_arbitral_decree_type = 8 OR message_arbitral_decree_type = 21 OR message_arbitral_decree_type = 25)";
		
		/// <summary>
		/// Only rows that match the old item id, the procedure and the item type are repointed;
		/// rows with the same old item id but a different item type keep it.
		/// </summary>
		private const string MOVE_DEMAND_ON_ANOTHER_ITEM_TEXT = "UPDATE EfrsbDemand SET item_id=@new_item_id WHERE item_id=@old_item_id AND manager_procedure_id=@manager_procedure_id AND item_type=@item_type";




		public EfrsbDemandDAO(IDbConnection connection) : base(connection)
		{
			// Maps the default source table name to EfrsbDemand, so rows loaded by every Fill call
			// land in the dataset's EfrsbDemand table rather than in a new table named "Table".
			da.TableMappings.Add("Table", TABLE_NAME);
		}

		/// <summary>
		/// Parameters get no values here; each names its source column, so when rows are saved
		/// every parameter takes its value from that column of the row being written.
		/// message_number is sized 50 and every other parameter is left at size 0.
		/// </summary>
		private void AddInsertParamsInCommand(IDbCommand command)
		{
			command.AddParameterWithoutValue("@id", DbType.Guid, 0, "id", _dbParamExtension);
			command.AddParameterWithoutValue("@manager_procedure_id", DbType.Guid, 0, "manager_procedure_id", _dbParamExtension);
			command.AddParameterWithoutValue("@item_id", DbType.Guid, 0, "item_id", _dbParamExtension);
			command.AddParameterWithoutValue("@debtor_id", DbType.Guid, 0, "debtor_id", _dbParamExtension);
			command.AddParameterWithoutValue("@message_number", DbType.String, 50, "message_number", _dbParamExtension);
			command.AddParameterWithoutValue("@message_date", DbType.DateTime, 0, "message_date", _dbParamExtension);
			command.AddParameterWithoutValue("@message_efrsb_identity", DbType.Guid, 0, "message_efrsb_identity", _dbParamExtension);
			command.AddParameterWithoutValue("@message_type", DbType.Int16, 0, "message_type", _dbParamExtension);
			command.AddParameterWithoutValue("@message_arbitral_decree_type", DbType.Int16, 0, "message_arbitral_decree_type", _dbParamExtension);
			command.AddParameterWithoutValue("@date_need_occurrence", DbType.DateTime, 0, "date_need_occurrence", _dbParamExtension);
			command.AddParameterWithoutValue("@date_estimated", DbType.DateTime, 0, "date_estimated", _dbParamExtension);
			command.AddParameterWithoutValue("@item_type", DbType.Int16, 0, "item_type", _dbParamExtension);
		}

		private void AddUpdateParamsInCommand(IDbCommand command)
		{
			command.AddParameterWithoutValue("@manager_procedure_id", DbType.Guid, 0, "manager_procedure_id", _dbParamExtension);
			command.AddParameterWithoutValue("@item_id", DbType.Guid, 0, "item_id", _dbParamExtension);
			command.AddParameterWithoutValue("@debtor_id", DbType.Guid, 0, "debtor_id", _dbParamExtension);
			command.AddParameterWithoutValue("@message_number", DbType.String, 50, "message_number", _dbParamExtension);
			command.AddParameterWithoutValue("@message_date", DbType.DateTime, 0, "message_date", _dbParamExtension);
			command.AddParameterWithoutValue("@message_efrsb_identity", DbType.Guid, 0, "message_efrsb_identity", _dbParamExtension);
			command.AddParameterWithoutValue("@message_type", DbType.Int16, 0, "message_type", _dbParamExtension);
			command.AddParameterWithoutValue("@message_arbitral_decree_type", DbType.Int16, 0, "message_arbitral_decree_type", _dbParamExtension);
			command.AddParameterWithoutValue("@date_need_occurrence", DbType.DateTime, 0, "date_need_occurrence", _dbParamExtension);
			command.AddParameterWithoutValue("@date_estimated", DbType.DateTime, 0, "date_estimated", _dbParamExtension);
			command.AddParameterWithoutValue("@item_type", DbType.Int16, 0, "item_type", _dbParamExtension);
			command.AddParameterWithoutValue("@id", DbType.Guid, 0, "id", _dbParamExtension);
		}

		/// <summary>
		/// Writes only rows in Added state through the data adapter; if there are none, the
		/// database is not touched. Rows in other states in the same dataset are left as they are.
		/// </summary>
		public void DoInsertCommand(EfrsbDemandDS ds, IDbTransaction tr = null)
		{
			try
			{
				// A new command is created on each call, set as the insert command and disposed
				// when the block ends; the next insert call replaces it with a new one.
				using (da.InsertCommand = _conn.CreateCommand())
				{
					da.InsertCommand.CommandText = INSERT_COMMAND_TEXT;
					if (tr != null)
						da.InsertCommand.Transaction = tr;
					AddInsertParamsInCommand(da.InsertCommand);
					// GetChanges serves only as a test here, since it returns null when no row is
					// Added. Its result is a copy and is not what gets saved: the Select call
					// passes the live rows, so when the save succeeds their state changes land in
					// ds itself and a second call does not insert them again.
					var addedRows = ds.EfrsbDemand.GetChanges(DataRowState.Added);
					if (addedRows != null)
					{
						((System.Data.Common.DbDataAdapter)da).Update(ds.EfrsbDemand.Select("", "", DataViewRowState.Added));
					}
				}
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке добавить запись в таблицу {TABLE_NAME}.";
				_log.Error(msg, ex);
				// The original exception is kept as InnerException, but callers receive a plain
				// Exception and have to unwrap it to find the original type.
				throw new Exception(msg, ex);
			}
		}

		public EfrsbDemandDS DoSelectByManProcId(Guid manProcId, EfrsbDemandDS ds = null, IDbTransaction tr = null)
		{
			try
			{
				// With no dataset passed a new one is created; with one passed, Fill adds the
				// selected rows to what it already holds.
				if (ds == null)
					ds = new EfrsbDemandDS();

				// запустить запрос на получение информации
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = SELECT_BY_MANPROCID_COMMAND_TEXT;
					if (tr != null)
						da.SelectCommand.Transaction = tr;
					da.SelectCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					// Fill opens the connection itself if it is closed and closes it again
					// afterwards.
					da.Fill(ds);
				}
				return ds;
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке получить записи из таблицы {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		/// <summary>
		/// Получить список сообщений ЕФРСБ списка дел
		/// </summary>
		public EfrsbDemandDS DoSelectCommandByManProcIdAndMessageType(Guid manProcId, short messageType, EfrsbDemandDS ds = null, IDbTransaction tr = null)
		{
			try
			{
				if (ds == null)
					ds = new EfrsbDemandDS();

				// запустить запрос на получение информации
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = SELECT_BY_MANPROCID_AND_MESSAGETYPE_COMMAND_TEXT;
					if (tr != null)
						da.SelectCommand.Transaction = tr;
					da.SelectCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					// messageType is bound as Int16, matching the short column type used for
					// message_type in insert and update.
					da.SelectCommand.AddParameterWithValue("@message_type", DbType.Int16, messageType, _dbParamExtension);
					da.Fill(ds);
				}
				return ds;
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке получить записи из таблицы {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		/// <summary>
		/// Same pattern as the single message type select, filtering on
		/// message_arbitral_decree_type instead.
		/// </summary>
		public EfrsbDemandDS DoSelectCommandByManProcIdAndArbitraDecreeType(Guid manProcId, short arbitralDecree, EfrsbDemandDS ds = null, IDbTransaction tr = null)
		{
			try
			{
				if (ds == null)
					ds = new EfrsbDemandDS();

				// запустить запрос на получение информации
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = SELECT_BY_MANPROCID_AND_ARBITRALDECREETYPE_TEXT;
					if (tr != null)
						da.SelectCommand.Transaction = tr;
					da.SelectCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					da.SelectCommand.AddParameterWithValue("@message_arbitral_decree_type", DbType.Int16, arbitralDecree, _dbParamExtension);
					da.Fill(ds);
				}
				return ds;
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке получить записи из таблицы {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		/// <summary>
		/// Overload that matches any of several message types within one procedure by adding an OR
		/// group to the procedure-only query.
		/// </summary>
		public EfrsbDemandDS DoSelectCommandByManProcIdAndMessageType(Guid manProcId, short[] messageType, EfrsbDemandDS ds = null, IDbTransaction tr = null)
		{
			try
			{
				if (ds == null)
					ds = new EfrsbDemandDS();

				// запустить запрос на получение информации
				using (da.SelectCommand = _conn.CreateCommand())
				{
					// Starts from the procedure-only query; the loop below may append a filter to
					// it.
					da.SelectCommand.CommandText = SELECT_BY_MANPROCID_COMMAND_TEXT;
					if (tr != null)
						da.SelectCommand.Transaction = tr;
					da.SelectCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);

					StringBuilder stb = new StringBuilder();
					// A null array makes Count() throw ArgumentNullException, which the catch
					// below logs and wraps like any other failure.
					for (int i = 0; i < messageType.Count(); i++)
					{
						// Each value gets its own numbered placeholder, so only parameter names
						// are put into the SQL text and the values travel as parameters.
						var p = $"@message_type{i}";
						if (stb.Length > 0)
							stb.Append(" OR ");

						stb.Append("message_type=" + p);
						da.SelectCommand.AddParameterWithValue(p, DbType.Int16, messageType[i], _dbParamExtension);
					}
					// For {3, 5} the text ends with " AND (message_type=@message_type0 OR
					// message_type=@message_type1)"; an empty array adds nothing, so every row of
					// the procedure is returned.
					if (stb.Length > 0)
						da.SelectCommand.CommandText += $" AND ({stb})";

					da.Fill(ds);
				}
				return ds;
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке получить записи из таблицы {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		/// <summary>
		/// Получить сообщения для конкретного объекта
		/// </summary>
		public EfrsbDemandDS DoSelectCommandByManProcIditemIdAndMessageType(Guid manProcId, Guid itemId, short messageType, EfrsbDemandDS ds = null, IDbTransaction tr = null)
		{
			try
			{
				if (ds == null)
					ds = new EfrsbDemandDS();

				// запустить запрос на получение информации
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = SELECT_BY_MANPROCID_ITEMID_AND_MESSAGETYPE_COMMAND_TEXT;
					if (tr != null)
						da.SelectCommand.Transaction = tr;
					da.SelectCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					da.SelectCommand.AddParameterWithValue("@item_id", DbType.Guid, itemId, _dbParamExtension);
					da.SelectCommand.AddParameterWithValue("@message_type", DbType.Int16, messageType, _dbParamExtension);
					da.Fill(ds);
				}
				return ds;
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке получить записи из таблицы {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		/// <summary>
		/// Like the select by message type for one item, but filtering on item_type.
		/// </summary>
		public EfrsbDemandDS DoSelectCommandByManProcIditemIdAndItemType(Guid manProcId, Guid itemId, short itemType, EfrsbDemandDS ds = null, IDbTransaction tr = null)
		{
			try
			{
				if (ds == null)
					ds = new EfrsbDemandDS();

				// запустить запрос на получение информации
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = SELECT_BY_MANPROCID_ITEMID_AND_ITEMTYPE_COMMAND_TEXT;
					if (tr != null)
						da.SelectCommand.Transaction = tr;
					da.SelectCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					da.SelectCommand.AddParameterWithValue("@item_id", DbType.Guid, itemId, _dbParamExtension);
					da.SelectCommand.AddParameterWithValue("@item_type", DbType.Int16, itemType, _dbParamExtension);
					da.Fill(ds);
				}
				return ds;
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке получить записи из таблицы {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		public void DoUpdateCommand(EfrsbDemandDS ds, IDbTransaction tr = null)
		{
			try
			{
				using (da.UpdateCommand = _conn.CreateCommand())
				{
					da.UpdateCommand.CommandText = UPDATE_COMMAND_TEXT;
					if (tr != null)
						da.UpdateCommand.Transaction = tr;
					AddUpdateParamsInCommand(da.UpdateCommand);
					// As with insert, the null result only signals that no row is Modified.
					// ModifiedCurrent then passes the current values of modified rows, so Added
					// and Deleted rows are skipped here and need other calls.
					var updatedRows = ds.EfrsbDemand.GetChanges(DataRowState.Modified);
					if (updatedRows != null)
					{
						((System.Data.Common.DbDataAdapter)da).Update(ds.EfrsbDemand.Select("", "", DataViewRowState.ModifiedCurrent));
					}
				}
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке обновить записи в таблице {TABLE_NAME}.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		public void DoDeleteAllCommandByManProcId(Guid manProcId, IDbTransaction tr = null)
		{
			try
			{
				using (da.DeleteCommand = _conn.CreateCommand())
				{
					da.DeleteCommand.CommandText = DELETE_ALL_BY_MANPROCID_COMMAND_TEXT;
					if (tr != null)
						da.DeleteCommand.Transaction = tr;
					da.DeleteCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					// Runs directly, without the dataset. Unlike Fill, ExecuteNonQuery requires
					// the connection to be open already. The affected row count is discarded, so a
					// procedure with no rows is not an error.
					da.DeleteCommand.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке удалить записи из таблицы {TABLE_NAME} по процедуре.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		public void DoDeleteCommandByItemIdAndManProcId(Guid itemId, Guid manProcId, IDbTransaction tr = null)
		{
			try
			{
				using (da.DeleteCommand = _conn.CreateCommand())
				{
					da.DeleteCommand.CommandText = DELETE_ALL_BY_ITEMID_AND_MANPROCID_COMMAND_TEXT;
					if (tr != null)
						da.DeleteCommand.Transaction = tr;
					// Parameters are added in the order their placeholders appear in the SQL, item
					// first, even though the method takes the procedure id second.
					da.DeleteCommand.AddParameterWithValue("@item_id", DbType.Guid, itemId, _dbParamExtension);
					da.DeleteCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					da.DeleteCommand.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке удалить записи из таблицы {TABLE_NAME} по процедуре.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		public void DoDeleteAllCompleteProcedureMessagesByManProcId(Guid manProcId, IDbTransaction tr = null)
		{
			try
			{
				using (da.DeleteCommand = _conn.CreateCommand())
				{
					da.DeleteCommand.CommandText = DELETE_ALL_COMPLETE_MESSAGES_BY_MANPROCID_COMMAND_TEXT;
					if (tr != null)
						da.DeleteCommand.Transaction = tr;
					// The name must match @manproc_id in
					// DELETE_ALL_COMPLETE_MESSAGES_BY_MANPROCID_COMMAND_TEXT.
					da.DeleteCommand.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);
					da.DeleteCommand.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				string msg = $"Ошибка при попытке удалить запись из таблицы {TABLE_NAME} по процедуре.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

		/// <summary>
		/// Repoints rows of one item type from oldItemId to newItemId within the procedure. If no
		/// row matches, nothing changes, and if both ids are equal, the matching rows are rewritten
		/// with the same value.
		/// </summary>
		public void MoveDemandOnAnotherItem(Guid oldItemId, Guid newItemId, Guid manProcId, short itemType, IDbTransaction tr = null)
		{
			try
			{
				using (da.UpdateCommand = _conn.CreateCommand())
				{
					da.UpdateCommand.CommandText = MOVE_DEMAND_ON_ANOTHER_ITEM_TEXT;
					if (tr != null)
						da.UpdateCommand.Transaction = tr;
					da.UpdateCommand.AddParameterWithValue("@new_item_id", DbType.Guid, newItemId, _dbParamExtension);
					da.UpdateCommand.AddParameterWithValue("@old_item_id", DbType.Guid, oldItemId, _dbParamExtension);
					da.UpdateCommand.AddParameterWithValue("@manager_procedure_id", DbType.Guid, manProcId, _dbParamExtension);
					da.UpdateCommand.AddParameterWithValue("@item_type", DbType.Int16, itemType, _dbParamExtension);
					// The count of moved rows is discarded, and datasets loaded earlier still show
					// the old item_id until they are loaded again.
					da.UpdateCommand.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				string msg = "Ошибка при попытке перенести записи в таблице EfrsbDemand на другой объект.";
				_log.Error(msg, ex);
				throw new Exception(msg, ex);
			}
		}

	}
}
