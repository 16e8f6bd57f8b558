/*
 * Builds and runs Microsoft Access SQL for the procedure tab, reusing the select list, filters and
 * sorting from BaseDAO and turning each result into models through DataMapController. Every query
 * runs on the shared connection from DB.g_Connection, which this class neither opens nor closes.
 * Paging is emulated with nested TOP queries, and every database error is rethrown as a
 * BOException with a Russian message and the original exception as inner exception.
 */
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Exntensions;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.DAO
{
    /// <summary>
    /// DAO для работы в Microsoft Access
    /// </summary>
    internal class MADAO : BaseDAO
    {
        /// <summary>
        /// Read on every call, so each command uses whatever connection DB.g_Connection holds at
        /// that moment.
        /// </summary>
        private IDbConnection Conn => DB.g_Connection;

        public override string GetFrom()
        {
            var str = new StringBuilder();
            // Access requires each join in a chain to be wrapped in parentheses, which is why the
            // FROM clause opens with three and closes one after each LEFT JOIN.
            str.AppendLine("(((ManagerProcedure AS MP");
            str.AppendLine("LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id)");
            str.AppendLine("LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id)");
            str.AppendLine("LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id)");
            str.AppendLine(LEFT_JOIN_ED_TEXT);
            return str.ToString();
        }

        /// <summary>
        /// Emulates OFFSET, which Access lacks: the inner query takes the first Offset manproc_id
        /// values under the filter and sort, the LEFT JOIN with IS NULL drops those rows, and the
        /// outer TOP keeps Limit of the rest. For example Offset 40 and Limit 20 skip the first 40
        /// rows and return rows 41 to 60.
        /// </summary>
        private IDbCommand GetOffsetListCommand(IDbConnection conn, QueryInfo query)
        {
            var command = conn.CreateCommand();

            var builder = new StringBuilder();
            builder.AppendLine($"SELECT TOP {query.FilterModel.Limit} *");
            builder.AppendLine("FROM (SELECT");
            builder.AppendLine(SelectFileds);
            builder.AppendLine("FROM (" + GetFrom() + ")");
            builder.AppendLine("LEFT JOIN ( ");
            builder.AppendLine($"SELECT TOP {query.FilterModel.Offset} *");
            builder.AppendLine("FROM (SELECT MP.manproc_id");
            builder.AppendLine("FROM " + GetFrom());
            // The inner and outer queries must filter and sort the same way, otherwise the skipped
            // ids would not be the leading rows of the outer list.
            AddWhere(builder, query, command);

            builder.AppendWithAnd(GetFilterWhere(command, query)).AppendLine();
            AddSort(builder, query);

            builder.AppendLine(")) AS Table2 ON Table2.manproc_id = MP.manproc_id");
            builder.AppendLine("WHERE Table2.manproc_id IS NULL");
            builder.AppendWithAnd(GetProcedureWhere(command, query));
            builder.AppendWithAnd(GetFilterWhere(command, query));

            AddSort(builder, query);
            builder.AppendLine(")");

            command.CommandText = builder.ToString();

            return command;
        }

        /// <summary>
        /// First-page variant with no exclusion join, used when Offset is 0 since nothing has to be
        /// skipped.
        /// </summary>
        private IDbCommand GetListCommand(IDbConnection conn, QueryInfo query)
        {
            var command = conn.CreateCommand();

            var builder = new StringBuilder();
            builder.AppendLine($"SELECT TOP {query.FilterModel.Limit} *");
            builder.AppendLine("FROM (SELECT");
            builder.AppendLine(SelectFileds);
            builder.AppendLine("FROM " + GetFrom());
            AddWhere(builder, query, command);

            AddSort(builder, query);
            builder.AppendLine(")");
            command.CommandText = builder.ToString();

            return command;
        }

        public override List<TabItemInfo> GetTabItems(QueryInfo query)
        {
            try
            {
                // The branch on Offset picks the command; both select the same SelectFileds
                // columns, so the same mapper reads either result.
                using (var command = (query.FilterModel.Offset > 0) ? GetOffsetListCommand(Conn, query) : GetListCommand(Conn, query))
                using (var reader = command.ExecuteReader())
                {
                    return DataMapController.GetTabItems(reader);
                }
            }
            catch (Exception e)
            {
                throw new BOException("Ошибка при получении процедур и сообщений ЕФРСБ", e);
            }
        }

        public override long GetItemsTotalCount(QueryInfo query)
        {
            try
            {
                using (var command = GetItemsTotalCountCommand(Conn, query))
                {
                    // The scalar is unboxed as int and widened to long, so the provider has to
                    // return the count as an Int32.
                    return (int)command.ExecuteScalar();
                }
            }
            catch (Exception e)
            {
                throw new BOException("Ошибка при получении количества процедур", e);
            }
        }

        public override long GetCountPublicationsForProcessing(QueryInfo query)
        {
            try
            {
                using (var command = GetCountPublicationsForProcessingCommand(Conn, query))
                {
                    return (int)command.ExecuteScalar();
                }
            }
            catch (Exception e)
            {
                throw new BOException("Ошибка при подсчёте процедур без сообщений", e);
            }
        }

        public override TabItemInfo GetTabItem(QueryInfo query, Guid id)
        {
            try
            {
                using (var command = GetTabItemCommand(Conn, query, id))
                using (var reader = command.ExecuteReader())
                {
                    // If the query returns several rows, DataMapController.GetTabItem keeps the
                    // last; no rows gives null.
                    return DataMapController.GetTabItem(reader);
                }
            }
            catch (Exception e)
            {
                throw new BOException("Ошибка при попытке получить данные о процедуре", e);
            }
        }

        public override List<Guid> GetTotalListIds(QueryInfo query)
        {
            try
            {
                using (var command = GetTotalListIdsCommand(Conn, query))
                using (var reader = command.ExecuteReader())
                {
                    return DataMapController.GetListIds(reader);
                }
            }
            catch (Exception e)
            {
                throw new BOException("Ошибка при попытке получить идентификаторы", e);
            }
        }
    }
}
