/*
 * Builds SQL text and parameters for a list of procedures from ManagerProcedure, left-joined to
 * debtor, procedure type, manager and a filtered EfrsbDemand subquery, then runs it and hands the
 * reader to DataMapController. Every command builder reuses GetFrom for the FROM part and the
 * shared filter and sort builders, so counts, pages and id lists all see the same rows. The filter
 * builders write SQL text and also add the matching parameters to the command they are given, so
 * the text and the parameters must go to the same command. Each database method opens its own
 * connection, runs one command and wraps any exception in BOException.
 */
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Exntensions;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.Seed.Enums;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Text;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.DAO
{
    /// <summary>
    /// DAO
    /// </summary>
    internal class BaseDAO : IDAO
    {
        #region Константы запроса

        /// <summary>
        /// Used as the whole select list by both count commands.
        /// </summary>
        public const string COUNT_TEXT = "COUNT(*)";
        public const string MP_TEXT = "ManagerProcedure AS MP";
        public const string LEFT_JOIN_D_TEXT = "LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id";
        public const string LEFT_JOIN_P_TEXT = "LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id";
        public const string LEFT_JOIN_M_TEXT = "LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id";
        /// <summary>
        /// The subquery keeps only EfrsbDemand rows with item_type 1, message_type 1 and one of the
        /// listed decree type codes. Because it is a LEFT JOIN, a procedure with no matching row
        /// still appears with all ED columns null, and the NotPublished filter relies on that. A
        /// procedure with several matching rows yields one result row per match.
        /// </summary>
        public const string LEFT_JOIN_ED_TEXT =
            "LEFT JOIN " +
            "(" +
                "SELECT id, message_number, message_date, message_efrsb_identity, manager_procedure_id " +
                "FROM EfrsbDemand WHERE item_type = 1 " +
                "AND message_type = 1 " +
                "AND message_arbitral_decree_type IN (1,7,11,18,19)" +
            ") AS ED " +
            "ON ED.manager_procedure_id=MP.manproc_id";
        /// <summary>
        /// Набор полей для выбора
        /// </summary>
        public static readonly IEnumerable<string> selectFileds = new List<string> {
            "MP.manproc_id AS mp_manproc_id",
            "MP.procedure_start AS mp_procedure_start",
            "MP.proc_start_resolute AS mp_proc_start_resolute",
            "MP.assigned_manager_date AS mp_assigned_manager_date",
            "MP.assigned_manager_resolute AS mp_assigned_manager_resolute",
            "MP.fedresurs_number AS mp_fedresurs_number",
            "MP.fedresurs_date AS mp_fedresurs_date",

            "D.deptor_id AS d_deptor_id",
            "D.name AS d_name",
            "D.inn AS d_inn",

            "P.procedure_id AS p_procedure_id, P.shortname AS p_shortname",

            "M.lastname AS m_lastname",
            "M.firstname AS m_firstname",
            "M.middlename AS m_middlename",

            "ED.id AS ed_id",
            "ED.message_number AS ed_message_number",
            "ED.message_date AS ed_message_date",
            "ED.message_efrsb_identity AS ed_message_efrsb_identity",
        };


        /// <summary>
        /// Joins the entries with ", ". One entry already holds two columns, p_procedure_id and
        /// p_shortname, so the joined text is still a valid column list. The AS aliases are the
        /// column names the reader returns.
        /// </summary>
        public static string SelectFileds => string.Join(", ", selectFileds);

        #endregion

        #region Формирование частей SQL

        /// <summary>
        /// Returns the table and join text without the FROM keyword, so every caller writes "FROM "
        /// in front of it. Each join goes on its own line.
        /// </summary>
        public virtual string GetFrom()
        {
            var sb = new StringBuilder();
            sb.AppendLine("ManagerProcedure AS MP ");
            sb.AppendLine(LEFT_JOIN_D_TEXT);
            sb.AppendLine(LEFT_JOIN_P_TEXT);
            sb.AppendLine(LEFT_JOIN_M_TEXT);
            sb.AppendLine(LEFT_JOIN_ED_TEXT);
            return sb.ToString();
        }

        /// <summary>
        /// Adds a condition and its parameter only for filters that are set. When none are set it
        /// returns an empty builder, and AppendWithAnd then adds nothing.
        /// </summary>
        public static StringBuilder GetProcedureWhere(IDbCommand cmd, QueryInfo query)
        {
            var condition = new StringBuilder();

            if (query.FilterModel.ManagerId != null)
            {
                condition.AppendWithAnd("MP.manager_id = @manager_id");
                cmd.AddParameterWithValue("@manager_id", DbType.Guid, query.FilterModel.ManagerId.Value);
            }

            if (query.FilterModel.ProcedureTypeId != null)
            {
                condition.AppendWithAnd("MP.procedure_id = @procedure_id");
                cmd.AddParameterWithValue("@procedure_id", DbType.Guid, query.FilterModel.ProcedureTypeId.Value);
            }

            // All adds no condition. OnlyClosed binds @closed to true, and any other value binds
            // it to false.
            if (query.FilterModel.ShowProcedures != ProceduresCloseTypes.All)
            {
                condition.AppendWithAnd("MP.closed = @closed");
                cmd.AddParameterWithValue("@closed", DbType.Boolean, query.FilterModel.ShowProcedures == ProceduresCloseTypes.OnlyClosed);
            }

            return condition;
        }

        /// <summary>
        /// Builds the text-search and publication conditions. The search syntax depends on the
        /// connection type read from config.
        /// </summary>
        public static StringBuilder GetFilterWhere(IDbCommand cmd, QueryInfo query)
        {
            var condition = new StringBuilder();

            if (!string.IsNullOrEmpty(query.FilterModel.ProcedureFilter))
            {
                // The "MA" branch concatenates with & and escapes with brackets. For a filter of
                // "50%" the parameter becomes "%50[%]%". The other branch concatenates with || and
                // matches with ILIKE, turning the same filter into "%50\%%".
                if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
                {
                    condition.AppendWithAnd("D.name & \", \" & P.shortname LIKE @procedure_name");
                    cmd.AddParameterWithValue($"@procedure_name", DbType.String, $"%{query.FilterModel.ProcedureFilter.FixMaSqlLikeString()}%");
                }
                else
                {
                    // The builder is still empty at this point, so no AND separator is needed. The
                    // trailing space keeps the condition apart from any condition appended after
                    // it.
                    condition.Append("D.name || ', ' || P.shortname ILIKE @procedure_name ");
                    cmd.AddParameterWithValue($"@procedure_name", DbType.String, $"%{query.FilterModel.ProcedureFilter.FixSqlLikeString()}%");
                }
            }

            // None adds nothing. NotPublished matches a row when either the message number or the
            // date is null, which includes procedures with no ED row at all. Published requires
            // both values to be present.
            if (query.FilterModel.PublicationFilter != PublicationFilterType.None)
            {
                if (query.FilterModel.PublicationFilter == PublicationFilterType.NotPublished)
                    condition.AppendWithAnd($"(ED.message_number IS NULL OR ED.message_date IS NULL)");
                else if (query.FilterModel.PublicationFilter == PublicationFilterType.Published)
                    condition.AppendWithAnd($"(ED.message_number IS NOT NULL AND ED.message_date IS NOT NULL)");
            }

            return condition;
        }

        /// <summary>
        /// Joins the procedure conditions and the other filter conditions with AND. The WHERE
        /// keyword is written only when at least one condition exists, so with no filters the query
        /// returns every joined row.
        /// </summary>
        public static void AddWhere(StringBuilder cmdText, QueryInfo query, IDbCommand cmd)
        {
            var condition = new StringBuilder();

            // параметры связанные с процедурой
            condition.AppendWithAnd(GetProcedureWhere(cmd, query));
            // остальные параметры
            condition.AppendWithAnd(GetFilterWhere(cmd, query));

            if (condition.Length > 0)
                cmdText.Append(" WHERE ").Append(condition).AppendLine();
        }

        /// <summary>
        /// Sort keys are added in a fixed order: procedure, then introduction date, then
        /// publication number. A key is skipped when its order is None. With all three set to
        /// Ascending the result is "ORDER BY D.name ASC, P.shortname ASC, IIF(...) ASC,
        /// ED.message_number ASC".
        /// </summary>
        public static void AddSort(StringBuilder cmdText, QueryInfo query)
        {
            var sortText = new StringBuilder();

            // Поле процедура
            AddSort(sortText, query.SortModel.ProcedureSort, "D.name");
            // The procedure column sorts on two keys, debtor name and then procedure short name,
            // in the same direction.
            AddSort(sortText, query.SortModel.ProcedureSort, "P.shortname");

            // Поле дата введения
            AddSort(sortText, query.SortModel.DateOfIntroductionSort, "MP.proc_start_resolute", "MP.procedure_start");

            // Поля публикация
            AddSort(sortText, query.SortModel.PublicationSort, "ED.message_number");

            if (sortText.Length > 0)
                cmdText.Append(" ORDER BY ").Append(sortText).AppendLine();
        }

        /// <summary>
        /// Any value other than Ascending gives DESC; None is filtered out before this is called.
        /// </summary>
        public static string GetSortText(SortOrder sort) => sort == SortOrder.Ascending ? "ASC" : "DESC";

        /// <summary>
        /// Adds one "column ASC/DESC" term with a comma separator, or nothing when the order is
        /// None.
        /// </summary>
        public static void AddSort(StringBuilder sb, SortOrder sort, string str)
        {
            if (sort == SortOrder.None )
                return;

            sb.AppendWithComma($"{str} {GetSortText(sort)}");
        }

        /// <summary>
        /// Sorts by the resolution date and falls back to procedure_start where that date is null.
        /// For a descending sort this produces "IIF(MP.proc_start_resolute IS Null,
        /// MP.procedure_start, MP.proc_start_resolute) DESC".
        /// </summary>
        public static void AddSort(StringBuilder sb, SortOrder sort, string priorityDate, string secondDate)
        {
            if (sort == SortOrder.None)
                return;

            sb.AppendWithComma($"IIF({priorityDate} IS Null, {secondDate}, {priorityDate}) {GetSortText(sort)}");
        }

        #endregion

        #region Формирование команд

        /// <summary>
        /// Starts from a fixed condition that picks procedures without a complete ED message. The
        /// builder is therefore never empty, so AppendWithAnd puts AND before each non-empty set of
        /// filter conditions.
        /// </summary>
        public IDbCommand GetCountPublicationsForProcessingCommand(IDbConnection conn, QueryInfo query)
        {
            IDbCommand cmd = conn.CreateCommand();
            var cmdText = new StringBuilder();
            cmdText.AppendLine($"SELECT {COUNT_TEXT} ");
            cmdText.AppendLine($"FROM {GetFrom()}");
            cmdText.Append("WHERE (ED.message_number IS NULL OR ED.message_date IS NULL)");

            // параметры связанные с процедурой
            cmdText.AppendWithAnd(GetProcedureWhere(cmd, query));
            // остальные параметры
            cmdText.AppendWithAnd(GetFilterWhere(cmd, query));

            cmd.CommandText = cmdText.ToString();

            return cmd;
        }

        /// <summary>
        /// Uses the same FROM and WHERE as the list query, so the total it returns matches the rows
        /// the list can page through.
        /// </summary>
        public IDbCommand GetItemsTotalCountCommand(IDbConnection conn, QueryInfo query)
        {
            IDbCommand cmd = conn.CreateCommand();
            var cmdText = new StringBuilder();
            cmdText.AppendLine($"SELECT {COUNT_TEXT} ");
            cmdText.AppendLine($"FROM {GetFrom()}");

            AddWhere(cmdText, query, cmd);

            cmd.CommandText = cmdText.ToString();

            return cmd;
        }

        /// <summary>
        /// LIMIT and OFFSET come after ORDER BY and are written into the text as literal values.
        /// For example, Limit 20 and Offset 40 return the third page of 20 rows.
        /// </summary>
        private IDbCommand GetListCommand(IDbConnection conn, QueryInfo query)
        {
            IDbCommand cmd = conn.CreateCommand();
            var cmdText = new StringBuilder();
            cmdText.AppendLine($"SELECT {SelectFileds}");
            cmdText.AppendLine($"FROM {GetFrom()}");

            AddWhere(cmdText, query, cmd);
            AddSort(cmdText, query);

            //LIMIT, OFFSET, порядок как в postgreSQL
            cmdText.AppendLine($"LIMIT {query.FilterModel.Limit}");
            cmdText.AppendLine($"OFFSET {query.FilterModel.Offset}");

            cmd.CommandText = cmdText.ToString();
            return cmd;
        }

        /// <summary>
        /// Selects one procedure by manproc_id, with the same columns and joins as the list query.
        /// </summary>
        public IDbCommand GetTabItemCommand(IDbConnection conn, QueryInfo query, Guid id)
        {
            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = $"SELECT {SelectFileds} FROM {GetFrom()} WHERE MP.manproc_id = @manproc_id";
            cmd.AddParameterWithValue($"@manproc_id", DbType.Guid, id);
            return cmd;
        }

        /// <summary>
        /// Applies the same filter and sort as the list query but without paging, so it returns the
        /// ids of all matching procedures in display order.
        /// </summary>
        public IDbCommand GetTotalListIdsCommand(IDbConnection conn, QueryInfo query)
        {
            IDbCommand cmd = conn.CreateCommand();
            var cmdText = new StringBuilder();
            cmdText.AppendLine($"SELECT MP.manproc_id");
            cmdText.AppendLine($"FROM {GetFrom()}");

            AddWhere(cmdText, query, cmd);
            AddSort(cmdText, query);

            cmd.CommandText = cmdText.ToString();
            return cmd;
        }

        #endregion

        #region Взаимодействие с БД

        /// <summary>
        /// The using declarations dispose the reader, the command and then the connection when the
        /// method ends, after the mapping has finished. Any failure, mapping included, is rethrown
        /// as BOException with the original exception inside.
        /// </summary>
        public virtual List<TabItemInfo> GetTabItems(QueryInfo query)
        {
            try
            {
                using var conn = DbConnectionUtils.GetAndOpenConnectionByConfig();
                using var cmd = GetListCommand(conn, query);
                using IDataReader dr = cmd.ExecuteReader();
                return DataMapController.GetTabItems(dr);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при получении данных", ex);
            }
        }

        public virtual long GetItemsTotalCount(QueryInfo query)
        {
            try
            {
                using var conn = DbConnectionUtils.GetAndOpenConnectionByConfig();
                using var cmd = GetItemsTotalCountCommand(conn, query);
                // The unboxing cast succeeds only if the provider returns the count as a 64-bit
                // integer. Any other type throws InvalidCastException, which is then wrapped in
                // BOException.
                return (long)cmd.ExecuteScalar();
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при получении количества процедур", ex);
            }
        }

        public virtual long GetCountPublicationsForProcessing(QueryInfo query)
        {
            try
            {
                using var conn = DbConnectionUtils.GetAndOpenConnectionByConfig();
                using var cmd = GetCountPublicationsForProcessingCommand(conn, query);
                return (long)cmd.ExecuteScalar();
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при подсчёте процедур без сообщений", ex);
            }
        }

        public virtual TabItemInfo GetTabItem(QueryInfo query, Guid id)
        {
            try
            {
                using var conn = DbConnectionUtils.GetAndOpenConnectionByConfig();
                using var cmd = GetTabItemCommand(conn, query, id);
                using IDataReader dr = cmd.ExecuteReader();
                // The reader from the single-row command is handed to DataMapController.GetTabItem
                // to build the result.
                return DataMapController.GetTabItem(dr);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при попытке получить данные о процедуре", ex);
            }
        }

        public virtual List<Guid> GetTotalListIds(QueryInfo query)
        {
            try
            {
                using var conn = DbConnectionUtils.GetAndOpenConnectionByConfig();
                using var cmd = GetTotalListIdsCommand(conn, query);
                using IDataReader dr = cmd.ExecuteReader();
                // The reader holds only the manproc_id column, in sort order, for
                // DataMapController.GetListIds.
                return DataMapController.GetListIds(dr);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при попытке получить идентификаторы", ex);
            }
        }

        #endregion
    }
}
