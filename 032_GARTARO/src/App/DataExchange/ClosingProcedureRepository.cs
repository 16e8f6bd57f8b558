using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.Data.CS;
using Maintenance = GARTARO.Data.CS.Maintenance;
using Models = GARTARO.Data.CS.Maintenance.Models;

namespace App.DataExchange {
	/// <summary>
	/// Lists open procedures whose switch date is at least two years old, as candidates for
	/// closing. Every query here filters on the same boundary date, fixed when the object is
	/// created.
	/// </summary>
	internal class ClosingProcedureRepository {
		// конструктор
		public ClosingProcedureRepository(System.Data.IDbConnection conn) {
			this.connection = conn;
			// The boundary is computed once, from the local date with the time cut off. A
			// repository kept past midnight keeps the old boundary. Example: created on
			// 15.03.2024, it selects switch dates up to and including 15.03.2022.
			this.boundaryDate = DateTime.Now.Date.AddYears(-2);
		}
		//______________________________________________________________________________________________________________________
		// выборка ид записей ManagerProcedure соответствующих идентификатору менеджера
		// возвращает: список полей (первичный ключ таблицы) записей ManagerProcedure
		// manager - идентификатор менеджера
		// функция получает записи процедур из таблицы ManagerProcedure по признакам: 
		//	ManagerProcedure.closed -> false
		//	ManagerProcedure.gartaro_procedure_switch_date -> 2 года от текущей даты  
		//	в случае если задан параметр manager - также производить выборку по ManagerProcedure.manager_id
		public Dictionary<Guid, bool> GetOpenProcedureIds(Guid? manager) {
			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.AppendLine("SELECT manproc_id FROM ManagerProcedure ");
			// The comparison is <=, so a procedure switched exactly two years ago today is
			// included. Rows with a NULL switch date never match.
			sqlCommand.AppendLine("WHERE closed = FALSE AND gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null) {
				sqlCommand.AppendLine("AND manager_id = @manager_id ");
			}
			// The keys are primary keys, so Add should never meet a duplicate. If it did, Add
			// would throw. Every value starts as false.
			var filteredKeys = new Dictionary<Guid, bool>();
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddTypedParameter(cmd, "@gartaro_procedure_switch_date", DbType.Date, boundaryDate);
				if(manager != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, manager);
				using(IDataReader iDataReader = cmd.ExecuteReader()) {
					while(iDataReader.Read()) {
						filteredKeys.Add(iDataReader.GetGuid(0), false);
					}
				}
			}
			return filteredKeys;
		}
		//______________________________________________________________________________________________________________________
		// получение записей ManagerProcedure без удаления
		// это список процедур которые можно отправить в закрытие и т.п. действия
		// возвращает: список записей ManagerProcedure
		// offset - смещение с начала выборки
		// limit - maxCount ограничение по количеству записей
		// manager - id менеджера для фильтрации процедур
		public Models.PagingData <Maintenance.ClosingProcedureInfo> GetClosingProcedures(int offset, int limit, Guid? manager) {
			if(offset < 0)
				offset = 0;

			// The total is counted before the limit check, so a zero or negative limit still
			// reports the real total with an empty page.
			var totalCount = GetCount(manager);
			if(limit <= 0)
				return new Models.PagingData<Maintenance.ClosingProcedureInfo> {
					Data = new List<Maintenance.ClosingProcedureInfo>(),
					Count = 0,
					Offset = offset,
					TotalCount = totalCount
				};

			List<Maintenance.ClosingProcedureInfo> res = null;
			try {
				// Offset 0 takes the same simple query on both providers. Only later pages need
				// provider-specific paging.
				if(offset == 0)
					res = GetFirstPage(limit, manager);
				else if(Common.IsOleDbConnection(connection))
					res = GetPageOleDb(offset, limit, manager);
				else if(Common.IsNpgsqlConnection(connection))
					res = GetPagePostgreSql(offset, limit, manager);
			}
			catch(Exception ex) {
				throw new ApplicationException("Произошла ошибка при получении списка процедур для закрытия, в ходе оптимизации БД.", ex);
			}
			return new Models.PagingData<Maintenance.ClosingProcedureInfo> {
				Data = res,
				Count = res.Count,
				Offset = offset,
				TotalCount = totalCount
			};
		}

		//______________________________________________________________________________________________________________________
		// обычное получение без смещений для записей ManagerProcedure
		// возвращает: список записей ManagerProcedure
		// maxCount - ограничение по количеству записей
		// manager - id менеджера для фильтрации процедур
		private List<Maintenance.ClosingProcedureInfo> GetFirstPage(int maxCount, Guid? manager) {
			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.Append("SELECT ");
			if(Common.IsOleDbConnection(connection))
				sqlCommand.AppendFormat("TOP {0} ", maxCount);
			sqlCommand.Append("MP.manproc_id, MP.gartaro_procedure_switch_date, D.name, P.shortname ");
			// The joins are wrapped in parentheses because OleDb (Access-style SQL) needs nested
			// parentheses for more than one JOIN. PostgreSQL accepts them as well.
			sqlCommand.AppendLine("FROM (ManagerProcedure MP ");
			sqlCommand.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
			sqlCommand.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
			sqlCommand.AppendLine("WHERE MP.closed = FALSE AND MP.gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			// Paging depends on this order. If two rows have the same D.name, their order is not
			// fixed, so pages may overlap or skip rows at the boundary.
			sqlCommand.AppendLine("ORDER BY D.name ASC ");
			if(Common.IsNpgsqlConnection(connection))
				sqlCommand.AppendFormat("LIMIT {0} ", maxCount);
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddTypedParameter(cmd, "@gartaro_procedure_switch_date", DbType.Date, boundaryDate);
				if(manager != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, manager.Value);
				using(IDataReader reader = cmd.ExecuteReader())
					return ReadProcedures(reader);
			}
		}
		//___________________________________________________________________________________________________________
		// получение кол-ва процедур в ManagerProcedure
		// возвращает: количество записей для выборки
		// manager - идентификатор менеджера для определения количества записей
		private int GetCount(Guid? manager) {
			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.Append("SELECT COUNT(*) ");
			sqlCommand.AppendLine("FROM ManagerProcedure MP ");
			// The count uses no joins. A procedure with no matching Deptor or ProcedureList row is
			// counted here but missing from the page queries, so TotalCount can exceed the rows
			// actually reachable.
			sqlCommand.AppendLine("WHERE MP.closed = FALSE AND MP.gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddTypedParameter(cmd, "@gartaro_procedure_switch_date", DbType.Date, boundaryDate);
				if(manager != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, manager.Value);
				try {
					object value = cmd.ExecuteScalar();
					// COUNT(*) normally returns a number. The DBNull check makes a null result
					// count as zero.
					if(!Common.IsDBNull(value))
						return Convert.ToInt32(value);
					return 0;
				}
				catch(Exception ex) {
					throw new ApplicationException("Произошла ошибка при получении количества процедур для закрытия в ходе оптимизации БД.", ex);
				}
			}
		}
		//_________________________________________________________________________________________________________________________________________
		// получение частичной выборки процедур в ManagerProcedure для OleDb
		// возвращает: список записей записей ManagerProcedure
		// offset - смещение с начала выборки
		// maxCount - ограничение по количеству записей
		// manager - id менеджера для фильтрации процедур
		private List<Maintenance.ClosingProcedureInfo> GetPageOleDb(int offset, int maxCount, Guid? manager) {
			StringBuilder sqlCommand = new StringBuilder();
			// OleDb paging without OFFSET: the inner query takes the first offset+limit ids
			// ordered by name ascending. The outer query returns them ordered descending, the
			// first offset of them in name order are dropped, and the result is then reversed.
			// Example: offset 20, limit 10 takes the first 30 ids, drops the first 20, and returns
			// rows 21–30 in ascending order.
			sqlCommand.Append("SELECT ");
			sqlCommand.Append("MP.manproc_id, MP.gartaro_procedure_switch_date, D.name, P.shortname ");
			sqlCommand.AppendLine("FROM ((ManagerProcedure MP ");
			sqlCommand.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
			sqlCommand.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id) ");
			sqlCommand.AppendLine("INNER JOIN ( ");
			// The OleDb provider binds parameters by position, not name. The inner query has
			// placeholders too, so the same names are repeated and added once. The order here must
			// match the order the parameters are added.
			sqlCommand.AppendFormat("  SELECT TOP {0} ", (maxCount + offset));
			sqlCommand.Append("  MP.manproc_id ");
			sqlCommand.AppendLine("  FROM ManagerProcedure MP ");
			sqlCommand.AppendLine("  INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
			sqlCommand.AppendLine("  WHERE MP.closed = FALSE AND MP.gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null)
				sqlCommand.AppendLine("  AND MP.manager_id = @manager_id ");
			sqlCommand.AppendLine("  ORDER BY D.name ASC ");
			sqlCommand.AppendLine(") SUB ON SUB.manproc_id = MP.manproc_id ");
			// The outer filter repeats the inner one. The join to SUB already limits the rows, and
			// the repeat keeps the outer result matching the same conditions.
			sqlCommand.AppendLine("WHERE MP.closed = FALSE AND MP.gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			sqlCommand.AppendLine("ORDER BY D.name DESC ");
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				// This uses the untyped AddParameter, unlike the DbType.Date used in the other
				// queries.
				Common.AddParameter(cmd, "@gartaro_procedure_switch_date", boundaryDate);
				if(manager != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, manager.Value);
				using(IDataReader reader = cmd.ExecuteReader()) {
					List<Maintenance.ClosingProcedureInfo> res = ReadProcedures(reader);
					res.RemoveRange(Math.Max(res.Count - offset, 0), Math.Min(offset, res.Count));
					// The query returned the page in descending order. Reversing restores
					// ascending order by name.
					res.Reverse();
					return res;
				}
			}
		}
		//_________________________________________________________________________________________________________________________________________
		// получение частичной выборки процедур для ManagerProcedure для PostgreSQL
		// возвращает: список записей записей ManagerProcedure
		// offset - смещение с начала выборки
		// maxCount - ограничение по количеству записей
		// manager - id менеджера для фильтрации процедур
		private List<Maintenance.ClosingProcedureInfo> GetPagePostgreSql(int offset, int maxCount, Guid? manager) {
			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.Append("SELECT ");
			sqlCommand.Append("MP.manproc_id, MP.gartaro_procedure_switch_date, D.name, P.shortname ");
			sqlCommand.AppendLine("FROM ManagerProcedure MP ");
			sqlCommand.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
			sqlCommand.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
			sqlCommand.AppendLine("WHERE MP.closed = FALSE AND MP.gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			sqlCommand.AppendLine("ORDER BY D.name ASC ");
			// Both values are ints formatted straight into the SQL text, so no parameter is needed
			// for them.
			sqlCommand.AppendFormat("LIMIT {0} ", maxCount);
			sqlCommand.AppendFormat("OFFSET {0} ", offset);
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddParameter(cmd, "@gartaro_procedure_switch_date", boundaryDate);
				if(manager != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, manager.Value);
				using(IDataReader reader = cmd.ExecuteReader())
					return ReadProcedures(reader);
			}
		}
		//_______________________________________________________________________________________________________________________
		// создание списка процедур из результата выборки
		// возвращает: список записей ManagerProcedure
		// reader - указатель на записи в таблице
		private List<Maintenance.ClosingProcedureInfo> ReadProcedures(IDataReader reader) {
			const string dateFormat = "dd.MM.yyyy";

			List<Maintenance.ClosingProcedureInfo> res = new List<Maintenance.ClosingProcedureInfo>();
			while(reader.Read()) {
				var item = new Maintenance.ClosingProcedureInfo();
				item.ManProcId = Common.ReadOrDefault<Guid>(reader, "manproc_id");
				item.ProcedureName = Common.ReadOrDefault<string>(reader, "name");
				item.ProcedureType = Common.ReadOrDefault<string>(reader, "shortname");
				var date0 = Common.ReadOrDefault<DateTime?>(reader, "gartaro_procedure_switch_date");
				// A NULL switch date gives a null string rather than an empty one. The format is
				// fixed, not taken from the current culture.
				item.ProcedureLastChangeDate = date0?.ToString(dateFormat);
				res.Add(item);
			}
			return res;
		}

		//______________________________________________________________________________________________________________________
		private IDbConnection connection;
		private readonly DateTime boundaryDate; // границы 2 года
	}
}
