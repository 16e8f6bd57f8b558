/*
 * Reads and writes violation rows and their types for a procedure over one shared IDbConnection.
 * Single values and counts are read with data readers or ExecuteScalar. Lists are loaded into
 * typed DataSets through a provider-specific adapter. Inserts and updates push the rows of a
 * ViolationDS through an adapter inside a local ReadCommitted transaction.
 * CopyViolationsToNewProcedure works inside a transaction the caller supplies and returns a map
 * from old violation ids to new ones.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;
using GARTARO.Subsidiary.Data.Datasets;
using System.Collections.Generic;
using System.Text;
using System.Linq;
using GARTARO.DBHelpers.Controllers;

namespace GARTARO.Subsidiary.Data.DAO
{
	/// <summary>
	/// Класс ViolationDAO осуществляет работу с базой данных по таблице Violation
	/// </summary>
	internal class ViolationDAO
	{
		/// <summary>
		/// Gets the connection.
		/// </summary>
		/// <value>The connection.</value>
		internal IDbConnection Connection
		{
			// Set once by the constructor and used by every public method to create commands; the
			// copy methods use the transaction's connection instead.
			get;
			private set;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ViolationDAO"/> class.
		/// </summary>
		/// <param name="conn">Содержит подключение</param>
		public ViolationDAO(IDbConnection conn)
		{
			this.Connection = conn;
		}

		/// <summary>
		/// Получение общего количества и суммы ущерба по всем нарушениям по процедуре
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <returns>Общее количество нарушений и сумма ущерба по всем нарушениям по процедуре</returns>
		public TotalInfo GetViolationTotals(Guid manprocId)
		{
			StringBuilder sb = new StringBuilder();

			// PostgreSQL's COUNT(*) returns bigint, so it is cast to int there for the GetInt32
			// call below to succeed.
			if (DBCommandsHelper.IsPostgresql(Connection))
				sb.Append("SELECT COUNT(*)::int, SUM(damage_sum) FROM Violation ");
			else
				sb.Append("SELECT COUNT(*), SUM(damage_sum) FROM Violation ");

			sb.Append("WHERE manproc_id = @manproc_id");

			IDataReader dr = null;
			try
			{
				using (IDbCommand cmd = Connection.CreateCommand())
				{
					cmd.CommandText = sb.ToString();
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

					using (dr = cmd.ExecuteReader())
					{
						// Starts at zero so that a procedure with no violations yields Count 0 and
						// Sum 0: SUM over no rows returns NULL, and the null check then leaves the
						// default.
						TotalInfo totalInfo = new TotalInfo { Count = 0, Sum = Decimal.Zero };
						if (dr.Read())
						{
							if (!DBCommandsHelper.IsDbNull(dr.GetValue(0)))
								totalInfo.Count = dr.GetInt32(0);
							if (!DBCommandsHelper.IsDbNull(dr.GetValue(1)))
								totalInfo.Sum = dr.GetDecimal(1);
						}

						return totalInfo;
					}
				}
			}
			catch (Exception ex)
			{
				// The reader may still be open if reading failed, so it is closed before the
				// wrapped exception is thrown.
				if (dr != null && !dr.IsClosed)
					dr.Close();
				throw new ApplicationException("Произошла ошибка при получении количества нарушений и суммы ущерба по процедуре", ex);
			}
		}

		/// <summary>
		/// Получение всех типов нарушений
		/// </summary>
		/// <returns>Типы нарушений</returns>
		public ViolationTypeDS GetAllViolationTypes()
		{
			string sqlText = "SELECT * FROM ViolationType";

			try
			{
				using (IDbCommand cmd = this.Connection.CreateCommand())
				{
					cmd.CommandText = sqlText;
					// The adapter comes from the helper because the concrete adapter type depends
					// on the connection's provider.
					IDbDataAdapter da = DBCommandsHelper.GetAdapter(this.Connection);
					da.SelectCommand = cmd;
					// By default Fill names its first result table "Table"; this mapping routes
					// the rows into the typed ViolationType table of the DataSet.
					da.TableMappings.Add("Table", "ViolationType");

					ViolationTypeDS ds = new ViolationTypeDS();
					da.Fill(ds);
					return ds;
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при получении типов нарушений", ex);
			}
		}

		/// <summary>
		/// Получение нарушений
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <returns>Нарушения</returns>
		public ViolationDS GetAllViolations(Guid manprocId)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("SELECT * FROM Violation ");
			sb.Append("WHERE manproc_id = @manproc_id ");
			// Ordering by type and then by number_line gives the per-type numbering sequence (see
			// GetLastNumberByTypeAndManprocId).
			sb.Append("ORDER BY violation_type_id, number_line");

			try
			{
				using (IDbCommand cmd = this.Connection.CreateCommand())
				{
					cmd.CommandText = sb.ToString();
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
					IDbDataAdapter da = DBCommandsHelper.GetAdapter(this.Connection);
					da.SelectCommand = cmd;
					da.TableMappings.Add("Table", "Violation");

					ViolationDS ds = new ViolationDS();
					da.Fill(ds);
					return ds;
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при получении нарушений", ex);
			}
		}

		/// <summary>
		/// Получение нарушения по идентификатору
		/// </summary>
		/// <param name="violationId">идентификатор нарушения</param>
		/// <returns>нарушения</returns>
		public ViolationDS GetViolationById(int violationId)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("SELECT * FROM Violation ");
			sb.Append("WHERE violation_id = @violation_id");

			try
			{
				using (IDbCommand cmd = this.Connection.CreateCommand())
				{
					cmd.CommandText = sb.ToString();
					DBCommandsHelper.AddParameterWithValue(cmd, "@violation_id", DbType.Int32, violationId);
					IDbDataAdapter da = DBCommandsHelper.GetAdapter(Connection);
					da.SelectCommand = cmd;
					da.TableMappings.Add("Table", "Violation");

					// Returns an empty Violation table, not null or an exception, when no row has
					// the given id.
					ViolationDS ds = new ViolationDS();
					da.Fill(ds);
					return ds;
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при получении нарушений", ex);
			}
		}

		/// <summary>
		/// Добавление нового нарушения
		/// </summary>
		/// <param name="ds">Хранит информацию о нарушении</param>
		public void AddViolation(ViolationDS ds)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("INSERT INTO Violation (violation_type_id,");
			sb.Append("start_date,finish_date,damage_sum,description,");
			sb.Append("manproc_id,number_line) VALUES (@violation_type_id,");
			sb.Append("@start_date,@finish_date,@damage_sum,@description,");
			sb.Append("@manproc_id,@number_line)");

			IDbTransaction tr = null;

			try
			{
				using (IDbCommand cmd = this.Connection.CreateCommand())
				{
					cmd.CommandText = sb.ToString();
					// The parameters are declared without values, each with its matching column
					// name; the adapter fills them from each added row when Update runs.
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@violation_type_id", DbType.Int32, 0, "violation_type_id");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@start_date", DbType.Date, 0, "start_date");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@finish_date", DbType.Date, 0, "finish_date");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@damage_sum", DbType.Currency, 0, "damage_sum");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@description", DbType.String, 0, "description");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@manproc_id", DbType.Guid, 0, "manproc_id");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@number_line", DbType.Int32, 0, "number_line");

					// BeginTransaction needs an already open connection. The transaction makes the
					// insert of every Added row in ds succeed or fail together.
					tr = this.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
					cmd.Transaction = tr;

					IDbDataAdapter da = DBCommandsHelper.GetAdapter(this.Connection);
					da.InsertCommand = cmd;
					da.TableMappings.Add("Table", "Violation");
					// Update runs the INSERT once for each row in the Violation table whose state
					// is Added. violation_id is not in the column list, so it is left for the
					// database to assign.
					da.Update(ds);

					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				// tr is null if the failure happened before the transaction began, so there is
				// nothing to roll back.
				if (tr != null)
					tr.Rollback();
				throw new ApplicationException("Произошла ошибка при добавлении нарушения", ex);
			}
		}

		/// <summary>
		/// Обновление нарушения
		/// </summary>
		/// <param name="ds">Содержит информацию о нарушении</param>
		public void UpdateViolation(ViolationDS ds)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("UPDATE Violation SET violation_type_id = @violation_type_id,");
			sb.Append("start_date = @start_date,finish_date = @finish_date,");
			sb.Append("damage_sum = @damage_sum,description = @description,");
			sb.Append("manproc_id = @manproc_id, number_line = @number_line ");
			sb.Append("WHERE violation_id = @violation_id");

			IDbTransaction tr = null;

			try
			{
				using (IDbCommand cmd = this.Connection.CreateCommand())
				{
					cmd.CommandText = sb.ToString();
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@violation_type_id", DbType.Int32, 0, "violation_type_id");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@start_date", DbType.Date, 0, "start_date");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@finish_date", DbType.Date, 0, "finish_date");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@damage_sum", DbType.Currency, 0, "damage_sum");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@description", DbType.String, 0, "description");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@manproc_id", DbType.Guid, 0, "manproc_id");
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@number_line", DbType.Int32, 0, "number_line");
					// violation_id feeds the WHERE clause, so each modified row updates only the
					// row with its own id.
					DBCommandsHelper.AddParameterWithoutValue(cmd, "@violation_id", DbType.Int32, 0, "violation_id");

					tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
					cmd.Transaction = tr;

					IDbDataAdapter da = DBCommandsHelper.GetAdapter(Connection);
					da.TableMappings.Add("Table", "Violation");
					da.UpdateCommand = cmd;
					// The same UPDATE command is also set as the insert command, so rows in the
					// Added state run this UPDATE text as well.
					da.InsertCommand = cmd;

					da.Update(ds);

					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				if (tr != null)
					tr.Rollback();
				throw new ApplicationException("Произошла ошибка при обновлении нарушения", ex);
			}
		}

		/// <summary>
		/// Получение номера последнего нарушения по типу нарушения и идентификатору процедуры
		/// </summary>
		/// <param name="violationTypeId">идентификатор типа нарушения</param>
		/// <param name="manprocId">фдентификатор процедуры</param>
		/// <returns>номер последнего нарушения по типу нарушения и идентификатору процедуры</returns>
		public int GetLastNumberByTypeAndManprocId(int violationTypeId, Guid manprocId)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("SELECT MAX(number_line) FROM Violation ");
			sb.Append("WHERE violation_type_id = @violation_type_id AND manproc_id = @manproc_id");

			try
			{
				using (IDbCommand cmd = Connection.CreateCommand())
				{
					cmd.CommandText = sb.ToString();
					DBCommandsHelper.AddParameterWithValue(cmd, "@violation_type_id", DbType.Int32, violationTypeId);
					DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
					object result = cmd.ExecuteScalar();

					return !DBCommandsHelper.IsDbNull(result) ? (int)result : 0;
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при получении номера последнего нарушения по типу нарушения и идентификатору процедуры", ex);
			}
		}

		/// <summary>
		/// Удаление нарушения
		/// </summary>
		/// <param name="violationId">идентификатор нарушения</param>
		public void DeleteViolation(int violationId)
		{
			string sql = "DELETE FROM Violation WHERE violation_id = @violation_id";

			try
			{
				using (IDbCommand cmd = Connection.CreateCommand())
				{
					cmd.CommandText = sql.ToString();
					DBCommandsHelper.AddParameterWithValue(cmd, "@violation_id", DbType.Int32, violationId);
					// The affected-row count is ignored, so deleting an id that does not exist
					// completes without error.
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при удалении нарушения", ex);
			}
		}


		/// <summary>
		/// Получение нарушений привлечения
		/// </summary>
		/// <param name="prosecutionId">идентификатор привлеченного</param>
		/// <returns>данные о нарушениях на которые есть привяза к привлечению</returns>
		public ViolationDS GetViolationsByProsecutionId(int prosecutionId)
		{
			// Only violations linked to the prosecution through ProsecutionViolation are returned;
			// V.* keeps the result shaped like the Violation table.
			string sql = @"SELECT V.* FROM ProsecutionViolation PV 
                               INNER JOIN Violation V ON V.violation_id = PV.violation_id
                               WHERE PV.prosecution_id = @prosecution_id";

			try
			{
				using (IDbCommand cmd = this.Connection.CreateCommand())
				{
					cmd.CommandText = sql;
					DBCommandsHelper.AddParameterWithValue(cmd, "@prosecution_id", DbType.Int32, prosecutionId);
					IDbDataAdapter da = DBCommandsHelper.GetAdapter(this.Connection);
					da.TableMappings.Add("Table", "Violation");
					da.SelectCommand = cmd;
					ViolationDS ds = new ViolationDS();
					da.Fill(ds);
					return ds;
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при получении нарушений связанных с привлечением.", ex);
			}
		}

		/// <summary>
		/// Копирование нарушений новое производство
		/// </summary>
		public Dictionary<int, int> CopyViolationsToNewProcedure(Guid oldManprocId, Guid newManprocId, IDbTransaction tr)
		{
			Dictionary<int, int> violationIdsTable = new Dictionary<int, int>();
			try
			{
				// The ids are read into a list first, which closes the reader before any insert
				// runs on the same connection.
				IEnumerable<int> violationIds = GetViolationIds(oldManprocId, tr);
				DataColumn[] columns = DBCommandsHelper.GetTableColumns(tr.Connection, "Violation");
				// New ids are taken as MAX(violation_id) + 1, + 2, and so on, rather than
				// generated by the database. Example: with MAX 40 and old ids 7 and 9, the copies
				// get 41 and 42, and the result is {7→41, 9→42}.
				int newId = GetMaxId(tr);
				foreach (var id in violationIds)
				{
					// fields overrides these columns in the copied row: the copy gets the new
					// procedure id and the next id. keys selects the source row by its old id.
					var fields = new Dictionary<string, object> { { "manproc_id", newManprocId }, { "violation_id", ++newId } };
					var keys = new Dictionary<string, object> { { "violation_id", id } };
					var insertCmd = CommandController.GetInsertFromSelectCommand(tr.Connection, "Violation", columns, fields, keys);
					// Each insert joins the caller's transaction. This method neither commits nor
					// rolls back, so any failure leaves that decision to the caller.
					insertCmd.Transaction = tr;
					using (insertCmd)
					{
						insertCmd.ExecuteNonQuery();
					}
					// Callers can use the old-to-new map to re-link rows that point at the copied
					// violations.
					violationIdsTable.Add(id, newId);
				}
				return violationIdsTable;
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при копировании данных о нарушениях в новую процедуру.", ex);
			}
		}

		/// <summary>
		/// Returns every violation id of the procedure under the given transaction, or an empty
		/// list if it has none. Each value goes through Convert.ToInt32, so provider-specific
		/// integer types are accepted.
		/// </summary>
		private IEnumerable<int> GetViolationIds(Guid manprocId, IDbTransaction tr)
		{
			const string sql = "SELECT violation_id FROM Violation WHERE manproc_id = @manproc_id";
			IDbCommand cmd = tr.Connection.CreateCommand();
			cmd.CommandText = sql;
			cmd.Transaction = tr;
			DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
			List<int> ids = new List<int>();
			try
			{
				using (cmd)
				{
					using (var reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							var value = reader.GetValue(0);
							ids.Add(Convert.ToInt32(value));
						}
					}
				}
				return ids;
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла ошибка при получении списка идентификаторов нарушений.", ex);
			}
		}

		/// <summary>
		/// Returns the largest violation_id in the whole table, or 0 when the table is empty, so
		/// the first copied id is then 1. It has no catch of its own, so errors surface through
		/// CopyViolationsToNewProcedure's wrapper.
		/// </summary>
		private int GetMaxId(IDbTransaction tr)
		{
			const string sql = "SELECT MAX(violation_id) FROM Violation";
			IDbCommand cmd = tr.Connection.CreateCommand();
			cmd.CommandText = sql;
			cmd.Transaction = tr;
			using (cmd)
			{
				var result = cmd.ExecuteScalar();
				if (result != null && result != DBNull.Value)
				{
					return Convert.ToInt32(result);
				}
				return 0;
			}
		}
	}
}
