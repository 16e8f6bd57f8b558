/*
 * Builds and runs PostgreSQL queries for a creditor-claim tab: a page of rows, several counts, a
 * full list of claim ids, a single row, and one update that marks inclusion as denied. Every read
 * query shares one FROM clause and a fixed base WHERE clause. Procedure conditions and user filter
 * conditions are appended to that base clause. Each filter's parameters are attached to the same
 * command whose text is being built. Each public method opens its own connection, disposes the
 * connection, command and reader, and wraps any failure in an ApplicationException that keeps the
 * original as its inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.CreditorClaim.Controllers;
using GARTARO.MonitoringProcedures.CreditorClaim.Exntensions;
using GARTARO.MonitoringProcedures.CreditorClaim.Models;

namespace GARTARO.MonitoringProcedures.CreditorClaim.DAO
{
    /// <summary>
    /// PostgreSQL implementation of the tab DAO. SelectFileds, GetFrom, GetProcedureWhere, AddSort
    /// and the exception texts come from the base class, so all the SQL built here depends on the
    /// aliases those members define (CC, CR, C, D, P, ED25, ED26).
    /// </summary>
    internal class PGDAOCreditorClaimTab : DAOCreditorClaimTab
    {
        /// <summary>
        /// SQL expression giving the contact name used for ILIKE matching. For the one listed
        /// type_id it joins lastname, firstname and middlename with single spaces, leaving out null
        /// or empty parts, so lastname "A", firstname null and middlename "B" gives "A B". Any
        /// other type uses lastname alone.
        /// </summary>
        private const string CONTACT_NAME_FOR_LIKE = @"CASE WHEN C.type_id = '00000001-0000-0000-0000-000000000000'::uuid THEN ((C.lastname::text || CASE WHEN C.firstname IS NULL OR C.firstname::text = ''::text THEN ''::text ELSE ' '::text || C.firstname::text END ) || CASE WHEN C.middlename IS NULL OR C.middlename::text = ''::text THEN ''::text ELSE ' '::text || C.middlename::text END )::character varying ELSE C.lastname END";

        /// <summary>
        /// Base condition for every query here. It keeps only root claims (claim_id = root_id)
        /// whose queue is outside 10 to 15 and is not 100, that are not denied, have a null status,
        /// and are either not included or have no exclusion date and reason. The ED25 or ED26
        /// message must also lack a number or date. For example, queue 12 is rejected, while queues
        /// 9 and 16 pass.
        /// </summary>
        private const string TAB_CLAIM_WHERE = @"CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)";

        /// <summary>
        /// Turns the filter model into AND-joined conditions and adds the matching parameters to
        /// cmd. The caller must therefore pass the same command that will run the returned text, or
        /// the @-placeholders will have no values.
        /// </summary>
        private static StringBuilder GetFilterWhere(IDbCommand cmd, QueryInfo query)
        {
            var result = new StringBuilder();

            if (query.FilterModel.ClaimDateFilter.HasValue)
            {
                // Claims with no receipt date are kept, so the date filter only removes claims
                // received before the chosen date.
                result.AppendWithAnd(@"(CC.receipt_date IS NULL OR CC.receipt_date >= @receipt_date)");
                DBCommandsHelper.AddParameterWithValue(
                    cmd,
                    "@receipt_date",
                    DbType.DateTime,
                    query.FilterModel.ClaimDateFilter
                );
            }

            if (!string.IsNullOrEmpty(query.FilterModel.ProcedureFilter))
            {
                // Matches against "district name, procedure short name". The value is wrapped as
                // %text% after FixSqlLikeString, so "abc" becomes a contains search for abc. The
                // match ignores case because it uses ILIKE.
                result.AppendWithAnd(@"D.name || ', ' || P.shortname ILIKE @procedure_name ");
                DBCommandsHelper.AddParameterWithValue(
                    cmd,
                    "@procedure_name",
                    DbType.String,
                    "%" + query.FilterModel.ProcedureFilter.FixSqlLikeString() + "%"
                );
            }

            if (!string.IsNullOrEmpty(query.FilterModel.CreditorFilter))
            {
                // Uses the same composed name as CONTACT_NAME_FOR_LIKE, so a search for "A B" can
                // match across lastname and middlename.
                result.AppendWithAnd($@"{CONTACT_NAME_FOR_LIKE} ILIKE @c_fullname");
                DBCommandsHelper.AddParameterWithValue(
                    cmd,
                    "@c_fullname",
                    DbType.String,
                    "%" + query.FilterModel.CreditorFilter.FixSqlLikeString() + "%"
                );
            }

            if (query.FilterModel.ReceivingCreditorDemandFilter != ReceivingCreditorDemandFilterType.None)
            {
                // NotPublished means the ED25 number or date is missing, and Published means both
                // are present. Because TAB_CLAIM_WHERE already needs one of ED25 or ED26 to be
                // incomplete, Published here leaves only rows whose ED26 is incomplete.
                if (query.FilterModel.ReceivingCreditorDemandFilter == ReceivingCreditorDemandFilterType.NotPublished)
                    result.AppendWithAnd($@"(ED25.message_number IS NULL OR ED25.message_date IS NULL)");
                else if (query.FilterModel.ReceivingCreditorDemandFilter == ReceivingCreditorDemandFilterType.Published)
                    result.AppendWithAnd($@"(ED25.message_number IS NOT NULL AND ED25.message_date IS NOT NULL)");
            }

            if (query.FilterModel.ClaimReviewSentFilter != OBVEVO.Domain.CreditorClaim.ClaimReviewSent.None)
            {
                // The enum's integer value is written straight into the SQL text instead of being
                // passed as a parameter.
                result.AppendWithAnd($@"CC.review_sent = {(int)query.FilterModel.ClaimReviewSentFilter}");
            }

            if (query.FilterModel.CreditorsDemandRegisteredFilter != CreditorsDemandRegisteredFilterType.None)
            {
                switch (query.FilterModel.CreditorsDemandRegisteredFilter)
                {
                    case CreditorsDemandRegisteredFilterType.NotPublished:
                        result.AppendWithAnd($@"(ED26.message_number IS NULL OR ED26.message_date IS NULL)");
                        break;
                    case CreditorsDemandRegisteredFilterType.Published:
                        result.AppendWithAnd($@"(ED26.message_number IS NOT NULL AND ED26.message_date IS NOT NULL)");
                        break;
                    case CreditorsDemandRegisteredFilterType.NotIncluded:
                        // NotIncluded checks only the include flag and ignores the ED26 message
                        // fields.
                        result.AppendWithAnd($@"CC.include = false");
                        break;
                }
            }

            return result;
        }

        public override List<TabItemInfo> GetTabItems(QueryInfo query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetListCommand(conn, query))
                    {
                        using (var r = cmd.ExecuteReader())
                        {
                            // Row mapping is handed to DataMapController, and the reader is
                            // disposed once the list is returned.
                            return DataMapController.GetTabItems(r);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_ITEMS_EXCEPTION_TEXT, ex);
            }
        }

        public override long GetItemsTotalCount(QueryInfo query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetItemsTotalCountCommand(conn, query))
                    {
                        // COUNT(*) yields a PostgreSQL bigint, which the cast unboxes to long.
                        return (long)cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_COUNT_ITEMS_EXCEPTION_TEXT, ex);
            }
        }

        private static IDbCommand GetListCommand(IDbConnection conn, QueryInfo query)
        {
            var result = conn.CreateCommand();

            var sql = new StringBuilder();
            // The order of the appended clauses matters. WHERE parts must come before the sort,
            // and the sort before LIMIT/OFFSET, which SQL requires. Paging without the sort would
            // return rows in no fixed order between pages.
            sql.AppendLine($@"SELECT {SelectFileds}");
            sql.AppendLine($@"FROM {GetFrom()}");
            sql.AppendLine(
                $@"WHERE {TAB_CLAIM_WHERE}");
            sql.AppendWithAnd(GetProcedureWhere(result, query));
            sql.AppendWithAnd(GetFilterWhere(result, query)).AppendLine();
            AddSort(sql, query);
            // Limit and Offset are placed directly into the text. For example, Limit 20 and Offset
            // 40 returns rows 41 to 60 of the sorted result.
            sql.AppendLine($@"LIMIT {query.FilterModel.Limit}");
            sql.AppendLine($@"OFFSET {query.FilterModel.Offset}");

            result.CommandText = sql.ToString();

            return result;
        }

        private static IDbCommand GetItemsTotalCountCommand(IDbConnection conn, QueryInfo query)
        {
            var result = conn.CreateCommand();

            var sql = new StringBuilder();
            // Uses the same FROM and WHERE as GetListCommand but has no sort or paging, so the
            // total agrees with the rows that can be paged through.
            sql.AppendLine($@"SELECT COUNT(*) ");
            sql.AppendLine($@"FROM {GetFrom()}");
            sql.AppendLine($@"WHERE {TAB_CLAIM_WHERE}");
            sql.AppendWithAnd(GetProcedureWhere(result, query));
            sql.AppendWithAnd(GetFilterWhere(result, query));

            result.CommandText = sql.ToString();

            return result;
        }

        public override long GetCountAboutReceiving(QueryInfo query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetCountAboutReceivingCommand(conn, query))
                    {
                        return (long)cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_COUNT_ITEMS_ABOUT_RECEIVING_EXCEPTION_TEXT, ex);
            }
        }

        private static IDbCommand GetCountAboutReceivingCommand(IDbConnection conn, QueryInfo query)
        {
            var result = conn.CreateCommand();

            var sql = new StringBuilder();
            sql.AppendLine($@"SELECT COUNT(*) ");
            sql.AppendLine($@"FROM {GetFrom()}");
            sql.AppendLine($@"WHERE {TAB_CLAIM_WHERE}");
            sql.AppendWithAnd(GetProcedureWhere(result, query));
            sql.AppendWithAnd(GetFilterWhere(result, query));
            // Adds "ED25 not published" on top of the user's filters. If the user filter is
            // ReceivingCreditorDemandFilter Published, the two conditions conflict and the count
            // is 0.
            sql.AppendWithAnd($@"(ED25.message_number IS NULL OR ED25.message_date IS NULL)");

            result.CommandText = sql.ToString();

            return result;
        }

        public override long GetCountAboutInclusion(QueryInfo query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetCountAboutInclusionCommand(conn, query))
                    {
                        return (long)cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_COUNT_ITEMS_ABOUT_INCLUSION_EXCEPTION_TEXT, ex);
            }
        }

        private static IDbCommand GetCountAboutInclusionCommand(IDbConnection conn, QueryInfo query)
        {
            var result = conn.CreateCommand();

            var sql = new StringBuilder();
            sql.AppendLine($@"SELECT COUNT(*) ");
            sql.AppendLine($@"FROM {GetFrom()}");
            sql.AppendLine($@"WHERE {TAB_CLAIM_WHERE}");
            sql.AppendWithAnd(GetProcedureWhere(result, query));
            sql.AppendWithAnd(GetFilterWhere(result, query));
            // Counts included claims whose ED26 number or date is still missing, within the
            // current filters.
            sql.AppendWithAnd($@"(ED26.message_number IS NULL OR ED26.message_date IS NULL)");
            sql.AppendWithAnd($@"CC.include = true");

            result.CommandText = sql.ToString();

            return result;
        }

        public override void SetDeniedInclusionInRegister(Guid claimId)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetDeniedInclusionInRegisterCommand(conn, claimId))
                    {
                        // The number of affected rows is ignored, so a claim id that matches
                        // nothing does not raise an error.
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_SET_DENiED_INCLUSION_IN_REGISTER_EXCEPTION_TEXT, ex);
            }
        }

        public override List<Guid> GetTotalListClaimId(QueryInfo query, bool isCreditorsDemandRegistered)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetTotalListClaimIdCommand(conn, query, isCreditorsDemandRegistered))
                    {
                        using (var r = cmd.ExecuteReader())
                        {
                            // Returns every matching claim id without paging, for example so an
                            // action can cover all filtered rows rather than one page.
                            return DataMapController.GetListClaimId(r);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_TOTAL_LIST_CLAIM_ID_EXCEPTION_TEXT, ex);
            }
        }

        private static IDbCommand GetTotalListClaimIdCommand(IDbConnection conn, QueryInfo query,
            bool isCreditorsDemandRegistered)
        {
            var result = conn.CreateCommand();

            var sql = new StringBuilder();
            sql.AppendLine($@"SELECT CC.claim_id");
            sql.AppendLine($@"FROM {GetFrom()}");
            sql.AppendLine($@"WHERE {TAB_CLAIM_WHERE}");
            sql.AppendWithAnd(GetProcedureWhere(result, query));
            sql.AppendWithAnd(GetFilterWhere(result, query));
            // When true, the list is narrowed to included claims, which mirrors the extra
            // condition in GetCountAboutInclusionCommand.
            if (isCreditorsDemandRegistered)
                sql.AppendWithAnd($@"CC.include = true");
            AddSort(sql, query);

            result.CommandText = sql.ToString();

            return result;
        }

        public override TabItemInfo GetTabItem(QueryInfo query, Guid claimId)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var cmd = GetTabItemCommand(conn, query, claimId))
                    {
                        using (var r = cmd.ExecuteReader())
                        {
                            // A row is found only if the claim still passes the base condition and
                            // all current filters. Whatever DataMapController returns when no row
                            // matches is passed on unchanged.
                            return DataMapController.GetTabItem(r);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(GET_ITEM_EXCEPTION_TEXT, ex);
            }
        }

        private static IDbCommand GetTabItemCommand(IDbConnection conn, QueryInfo query, Guid claimId)
        {
            var result = conn.CreateCommand();

            var sql = new StringBuilder();
            sql.AppendLine($@"SELECT");
            sql.AppendLine($@"{SelectFileds}");
            sql.AppendLine($@"FROM {GetFrom()}");
            sql.AppendLine($@"WHERE {TAB_CLAIM_WHERE}");
            sql.AppendWithAnd(GetProcedureWhere(result, query));
            sql.AppendWithAnd(GetFilterWhere(result, query));
            sql.AppendWithAnd($@"CC.claim_id = @claim_id");

            // The claim id is added after the filter parameters, on the same command, so its
            // placeholder name must not clash with those used in GetFilterWhere.
            DBCommandsHelper.AddParameterWithValue(result, "@claim_id", DbType.Guid, claimId);
            AddSort(sql, query);

            result.CommandText = sql.ToString();

            return result;
        }
    }
}
