/*
 * Lists closed ManagerProcedure records whose close date and switch date both fall on or before a
 * cutoff two years before the day the repository was built. GetClosedProcedureIds returns only the
 * matching ids. GetDeletingProcedures returns one page plus the total count. For that page it
 * picks a first-page query, an OleDb query built from nested TOP clauses, or a PostgreSQL
 * LIMIT/OFFSET query, depending on the offset and the connection type. Every query shares one
 * column list and one WHERE fragment, and the sort columns come from the filter through
 * GetSorting, so the OleDb path can run them reversed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.Data.CS;
using AccountCreation;
using DataAccess;
using Maintenance = GARTARO.Data.CS.Maintenance;
using Models = GARTARO.Data.CS.Maintenance.Models;

namespace App.Reporting.Meetings {
	internal class DeletingProcedureRepository {

		/// <summary>
		/// Shared by the first-page, OleDb and PostgreSQL queries. ReadProcedures reads these
		/// columns by their bare names (manproc_id, name, shortname and so on), so renaming or
		/// aliasing one here also needs a change there.
		/// </summary>
		private const string columnsString = "MP.manproc_id, MP.procedure_start, MP.gartaro_procedure_close_date, MP.gartaro_procedure_switch_date, D.name, P.shortname";
		/// <summary>
		/// Both date placeholders are bound to the same boundaryDate. Because the comparison is
		/// &lt;=, a procedure dated exactly on the cutoff day is included.
		/// </summary>
		private const string sqlCommandWhereNamePart = "WHERE MP.closed = TRUE AND MP.gartaro_procedure_close_date <= @gartaro_procedure_close_date AND MP.gartaro_procedure_switch_date <= @gartaro_procedure_switch_date";
		// конструктор
		public DeletingProcedureRepository(System.Data.IDbConnection conn) {
			// The repository neither opens nor closes this connection; every command is created on
			// it as it is.
			this.connection = conn;
			// Taken once from local time with the time part dropped, so an instance that lives
			// past midnight keeps the earlier cutoff until it is rebuilt.
			this.boundaryDate = DateTime.Now.Date.AddYears(-2);
		}
		//______________________________________________________________________________________________________________________
		// выборка ид записей ManagerProcedure подлежащих удалению
		// возвращает: список полей (первичный ключ таблицы) записей ManagerProcedure
		public Dictionary<Guid, bool> GetClosedProcedureIds(System.Nullable<Guid> manager) {
			// Менеджер выбирает процедуры с признаками: 
			//  – закрыта (Closed=TRUE)
			//  - gartaro_procedure_close_date < T (от 2 лет от текущей даты)	
			//  - gartaro_procedure_switch_date < T (от 2 лет от текущей даты)

			StringBuilder sqlCommand = new StringBuilder();
			// The code compares with <=, so rows dated exactly on the cutoff match too.
			sqlCommand.AppendLine("SELECT manproc_id FROM ManagerProcedure ");
			sqlCommand.AppendLine("WHERE closed = TRUE AND gartaro_procedure_close_date <= @gartaro_procedure_close_date AND gartaro_procedure_switch_date <= @gartaro_procedure_switch_date ");
			if(manager != null) {
				sqlCommand.AppendLine("AND manager_id = @manager_id ");
			}
			// Each found id maps to false. Dictionary.Add throws if the query ever returned the
			// same id twice.
			var filteredKeys = new Dictionary<Guid, bool>();
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddTypedParameter(cmd, "@gartaro_procedure_close_date", DbType.Date, boundaryDate);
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
		// получение записей ManagerProcedure, которые рекомендуется удалить
		// возвратает: список записей процедур на удаление
		// filter - фильтр удаляемых процедур (смещение, ограничение по количеству, менеджер, сортировка)
		public Models.PagingData <Maintenance.Models.DeletingProcedureInfo> GetDeletingProcedures(ProcedureListQuery filter) {
			// Clamping only the local copy is enough: a negative offset becomes 0 and takes the
			// first-page path. For that reason the page helpers can read filter.Offset directly.
			var offset = filter.Offset;
			if(offset < 0)
				offset = 0;

			var maxCount = filter.Limit;
			// The count is run before the limit check, so even a zero or negative limit reports
			// the real TotalCount with an empty page.
			var totalCount = GetCount(filter.ManagerId);
			if(maxCount <= 0)
				return new Models.PagingData<Maintenance.Models.DeletingProcedureInfo> {
					Data = new List<Maintenance.Models.DeletingProcedureInfo>(),
					Count = 0,
					Offset = offset,
					TotalCount = totalCount
				};

			List<Maintenance.Models.DeletingProcedureInfo> res = null;
			// Any failure in the page queries, including the ApplicationException that GetCount
			// throws when called from GetPageOleDb, is wrapped once more in the message below.
			try {
				if(offset == 0)
					res = GetFirstPage(filter);
				else if(Common.IsOleDbConnection(connection))
					res = GetPageOleDb(filter);
				else if(Common.IsNpgsqlConnection(connection))
					res = GetPagePostgreSql(filter);
			}
			catch(Exception ex) {
				throw new ApplicationException("Произошла ошибка при получении списка процедур на удаление, в ходе оптимизации БД.", ex);
			}
			return new Models.PagingData<Maintenance.Models.DeletingProcedureInfo> {
				Data = res,
				Count = res.Count,
				Offset = offset,
				TotalCount = totalCount
			};
		}

		//______________________________________________________________________________________________________________________
		// обычное получение без смещений для записей ManagerProcedure
		// возвращает: список записей ManagerProcedure
		// filter - фильтр удаляемых процедур
		private List<Maintenance.Models.DeletingProcedureInfo> GetFirstPage(ProcedureListQuery filter) {
			var maxCount = filter.Limit;
			var manager = filter.ManagerId;

			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.Append("SELECT ");
			// OleDb limits rows with TOP after SELECT, while PostgreSQL takes LIMIT at the end.
			// Each provider gets only its own form.
			if(Common.IsOleDbConnection(connection))
				sqlCommand.AppendFormat("TOP {0} ", maxCount);
			sqlCommand.AppendFormat("{0} ", columnsString);
			// The parentheses around the first join are the nesting that OleDb (Jet) syntax wants
			// for more than one join, and PostgreSQL accepts them as well.
			sqlCommand.AppendLine("FROM (ManagerProcedure MP ");
			sqlCommand.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
			sqlCommand.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
			sqlCommand.AppendFormat("{0} ", sqlCommandWhereNamePart).AppendLine();
			if(manager != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			// If the filter asks for no sort column, no ORDER BY is written, and the rows that TOP
			// or LIMIT keep are whatever order the database returns.
			AppendOrderBy(sqlCommand, filter);
			if(Common.IsNpgsqlConnection(connection))
				sqlCommand.AppendFormat("LIMIT {0} ", maxCount);
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				// Parameters are added in the order their placeholders first appear, which matters
				// where the provider binds them by position.
				Common.AddTypedParameter(cmd, "@gartaro_procedure_close_date", DbType.Date, boundaryDate);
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
			sqlCommand.AppendFormat("{0} ", sqlCommandWhereNamePart).AppendLine();
			if(manager != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddTypedParameter(cmd, "@gartaro_procedure_close_date", DbType.Date, boundaryDate);
				Common.AddTypedParameter(cmd, "@gartaro_procedure_switch_date", DbType.Date, boundaryDate);
				if(manager != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, manager.Value);
				try {
					// COUNT(*) normally returns a number; a DBNull result is still mapped to 0.
					object value = cmd.ExecuteScalar();
					if(!Common.IsDBNull(value))
						return Convert.ToInt32(value);
					return 0;
				}
				catch(Exception ex) {
					throw new ApplicationException("Произошла ошибка при получении количества процедур на удаление в ходе оптимизации БД.", ex);
				}
			}
		}
		//_________________________________________________________________________________________________________________________________________
		// получение частичной выборки процедур в ManagerProcedure для OleDb
		// возвращает: список записей записей ManagerProcedure
		// filter - фильтр удаляемых процедур
		private List<Maintenance.Models.DeletingProcedureInfo> GetPageOleDb(ProcedureListQuery filter) {
			// The last page may hold fewer rows than the limit, so the outer TOP takes only the rows
			// that lie past the offset.
			int pageSize = Math.Min(filter.Limit, GetCount(filter.ManagerId) - filter.Offset);
			// An offset at or past the total gives zero or a negative size; an empty list is
			// returned without querying.
			if(pageSize <= 0)
				return new List<Maintenance.Models.DeletingProcedureInfo>();
			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.AppendFormat("SELECT TOP {0} ", pageSize);
			sqlCommand.AppendFormat("{0} ", columnsString);
			sqlCommand.AppendLine("FROM ((ManagerProcedure MP ");
			sqlCommand.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
			sqlCommand.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id) ");
			sqlCommand.AppendLine("INNER JOIN ( ");
			// The inner query keeps the first Limit+Offset ids in the requested order. With offset
			// 20 and limit 10, that is the first 30.
			sqlCommand.AppendFormat("  SELECT TOP {0} ", (filter.Limit + filter.Offset));
			sqlCommand.Append("  MP.manproc_id ");
			sqlCommand.AppendLine("  FROM ManagerProcedure MP ");
			sqlCommand.AppendLine("  INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
			sqlCommand.AppendFormat("  {0}", sqlCommandWhereNamePart).AppendLine();
			if(filter.ManagerId != null)
				sqlCommand.AppendLine("  AND MP.manager_id = @manager_id ");
			AppendOrderBy(sqlCommand, filter);
			sqlCommand.AppendLine(") SUB ON SUB.manproc_id = MP.manproc_id ");
			sqlCommand.AppendFormat("{0} ", sqlCommandWhereNamePart).AppendLine();
			if(filter.ManagerId != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			// The outer query sorts those ids in the opposite direction, so its TOP pageSize takes
			// the last rows of the inner set. In the example these are rows 30 down to 21.
			AppendReversedOrderBy(sqlCommand, filter);
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				// Bound with the untyped AddParameter, unlike the typed date parameters in
				// GetFirstPage and GetCount.
				Common.AddParameter(cmd, "@gartaro_procedure_close_date", boundaryDate);
				Common.AddParameter(cmd, "@gartaro_procedure_switch_date", boundaryDate);
				if(filter.ManagerId != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, filter.ManagerId.Value);
				using(IDataReader reader = cmd.ExecuteReader()) {
					List<Maintenance.Models.DeletingProcedureInfo> res = ReadProcedures(reader);
					// Undoes the reversed outer sort, so the page comes back in the order the
					// filter asked for, for example rows 21–30.
					res.Reverse();
					return res;
				}
			}
		}
		//_________________________________________________________________________________________________________________________________________
		// получение частичной выборки процедур для ManagerProcedure для PostgreSQL
		// возвращает: список записей записей ManagerProcedure
		// filter - фильтр удаляемых процедур
		private List<Maintenance.Models.DeletingProcedureInfo> GetPagePostgreSql(ProcedureListQuery filter) {
			StringBuilder sqlCommand = new StringBuilder();
			sqlCommand.Append("SELECT ");
			sqlCommand.AppendFormat("{0} ", columnsString);
			sqlCommand.AppendLine("FROM ManagerProcedure MP ");
			sqlCommand.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
			sqlCommand.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
			sqlCommand.AppendFormat("{0} ", sqlCommandWhereNamePart).AppendLine();
			if(filter.ManagerId != null)
				sqlCommand.AppendLine("AND MP.manager_id = @manager_id ");
			AppendOrderBy(sqlCommand, filter);
			// Limit and Offset are ints written straight into the SQL. With offset 20 and limit
			// 10, rows 21–30 of the sorted set come back.
			sqlCommand.AppendFormat("LIMIT {0} ", filter.Limit);
			sqlCommand.AppendFormat("OFFSET {0} ", filter.Offset);
			using(IDbCommand cmd = connection.CreateCommand()) {
				cmd.CommandText = sqlCommand.ToString();
				Common.AddParameter(cmd, "@gartaro_procedure_close_date", boundaryDate);
				Common.AddParameter(cmd, "@gartaro_procedure_switch_date", boundaryDate);
				if(filter.ManagerId != null)
					Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, filter.ManagerId.Value);
				using(IDataReader reader = cmd.ExecuteReader())
					return ReadProcedures(reader);
			}
		}
		//_______________________________________________________________________________________________________________________
		private void AppendOrderBy(StringBuilder command, ProcedureListQuery filter) {
			// The "  ORDER BY" indent only keeps the nested OleDb query readable. The clause is
			// the same in every query.
			var sorting = GetSorting(filter, false);
			if(sorting.Any()) {
				command.AppendLine("  ORDER BY ");
				// Columns are joined by a comma and a newline, for example "D.name ASC," followed
				// by "MP.procedure_start DESC".
				command.AppendLine(string.Join($",{Environment.NewLine}", sorting));
			}
		}
		//_______________________________________________________________________________________________________________________
		private void AppendReversedOrderBy(StringBuilder command, ProcedureListQuery filter) {
			var sorting = GetSorting(filter, true);
			if(sorting.Any()) {
				command.AppendLine("  ORDER BY ");
				command.AppendLine(string.Join($",{Environment.NewLine}", sorting));
			}
		}

		/// <summary>
		/// reversed chooses the reversed direction for every column. Columns with
		/// SortDirection.None are skipped in both modes, so the normal and reversed lists always
		/// have the same columns.
		/// </summary>
		private List<string> GetSorting(ProcedureListQuery filter, bool reversed) {
			// Picks which direction mapper turns each SortDirection into SQL text.
			Func<SortDirection, string> mapFunct = null;
			if(reversed)
				mapFunct = ToReversedSqlDirection;
			else
				mapFunct = ToSqlDirection;
			// Precedence is fixed by the order of these checks (name, start date, close date,
			// switch date), not by the order the caller set them. Example: name Ascending plus
			// close date Descending gives "D.name ASC" then "MP.gartaro_procedure_close_date
			// DESC", and reversed gives DESC then ASC.
			var sorting = new List<string>();
			if(filter.SortProcedureName != SortDirection.None)
				sorting.Add("D.name " + mapFunct(filter.SortProcedureName));
			if(filter.SortProcedureStartDate != SortDirection.None)
				sorting.Add("MP.procedure_start " + mapFunct(filter.SortProcedureStartDate));
			if(filter.SortAmaProcedureCloseDate != SortDirection.None)
				sorting.Add("MP.gartaro_procedure_close_date " + mapFunct(filter.SortAmaProcedureCloseDate));
			if(filter.SortAmaProcedureSwitchDate != SortDirection.None)
				sorting.Add("MP.gartaro_procedure_switch_date " + mapFunct(filter.SortAmaProcedureSwitchDate));
			return sorting;
		}

		private string ToSqlDirection(SortDirection direction) {
			switch(direction) {
				case SortDirection.Ascending:
					return "ASC";
				case SortDirection.Descending:
					return "DESC";
				// A value other than Ascending or Descending yields an empty string. The column is
				// then written with no direction keyword, so the database default, ascending,
				// applies.
				default:
					return string.Empty;
			}
		}
		private string ToReversedSqlDirection(SortDirection direction) {
			switch(direction) {
				case SortDirection.Ascending:
					return "DESC";
				case SortDirection.Descending:
					return "ASC";
				// An empty string here leaves that column without a keyword, so it is not flipped
				// in reversed mode.
				default:
					return string.Empty;
			}
		}

		//_______________________________________________________________________________________________________________________
		// создание списка процедур из результата выборки
		// возвращает: список записей ManagerProcedure
		// reader - указатель на записи в таблице
		private List<Maintenance.Models.DeletingProcedureInfo> ReadProcedures(IDataReader reader) {
			// "dd.MM.yyyy" is a custom format, so the dots are written literally, day first.
			const string dateFormat = "dd.MM.yyyy";

			List<Maintenance.Models.DeletingProcedureInfo> res = new List<Maintenance.Models.DeletingProcedureInfo>();
			while(reader.Read()) {
				var item = new Maintenance.Models.DeletingProcedureInfo();
				item.ManProcId = Common.ReadOrDefault<Guid>(reader, "manproc_id");
				// procedure_start is read as a non-nullable DateTime and always formatted. The two
				// dates below are nullable and become null strings when absent.
				item.ProcedureStart = Common.ReadOrDefault<DateTime>(reader, "procedure_start").ToString(dateFormat);
				var date0 = Common.ReadOrDefault<DateTime?>(reader, "gartaro_procedure_close_date");
				item.ProcedureAmaClose = date0?.ToString(dateFormat);
				var date1 = Common.ReadOrDefault<DateTime?>(reader, "gartaro_procedure_switch_date");
				item.ProcedureLastSwitchDate = date1?.ToString(dateFormat);
				// D.name and P.shortname arrive under their bare column names "name" and
				// "shortname", which is how they are read here.
				item.ProcedureName = Common.ReadOrDefault<string>(reader, "name");
				item.ProcedureType = Common.ReadOrDefault<string>(reader, "shortname");
				res.Add(item);
			}
			return res;
		}

		//______________________________________________________________________________________________________________________
		private IDbConnection connection;
		/// <summary>
		/// Shared by every query as the cutoff for both the close date and the switch date.
		/// </summary>
		private readonly DateTime boundaryDate; // границы 2 года
	}
}
