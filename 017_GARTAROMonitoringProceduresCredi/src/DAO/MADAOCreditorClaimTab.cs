/*
 * Builds and runs the SQL for the creditor-claim tab, in a dialect that uses IIF, & concatenation
 * and TOP. Each public override gets a command from a builder, executes it, and maps reader
 * results through DataMapController. Any exception is wrapped in an ApplicationException with a
 * fixed message. Each private builder starts from the same GetFrom join text and the same base
 * WHERE text, then appends GetProcedureWhere and GetFilterWhere conditions that add their
 * parameters to the command as they go. As a result, lists, counts and single items all see the
 * same set of claims.
 */
namespace GARTARO.MonitoringProcedures.CreditorClaim.DAO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using Interfaces;
    using GARTARO.MonitoringProcedures.CreditorClaim.Models;
    using OBVEVO.Data;
    using Controllers;
    using GARTARO.DBHelpers;
    using GARTARO.MonitoringProcedures.CreditorClaim.Exntensions;

    internal class MADAOCreditorClaimTab : DAOCreditorClaimTab
    {

        /// <summary>
        /// Each command here is created from the connection this property returns. Commands and
        /// readers are disposed after use; the connection is not.
        /// </summary>
        private IDbConnection Conn
        {
            get
            {
                return DB.g_Connection;
            }
        }

    
        /// <summary>
        /// Returns the join text placed after FROM. CC is the root table and every other table is
        /// LEFT JOINed, so a claim with no registry, contact, procedure or message row still
        /// appears, with NULLs in those columns.
        /// </summary>
        private static string GetFrom()
        {
            var s = new StringBuilder();
            
            // The seven leading parentheses are closed one by one by the join lines from CR
            // through ED25, so each LEFT JOIN wraps all the joins before it. A new join in this
            // chain needs one more leading parenthesis and a closing one on its own line.
            s.AppendLine("(((((((CreditorClaim AS CC ");
            s.AppendLine("LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id)");
            s.AppendLine("LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id)");
            s.AppendLine("LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = CR.manproc_id)");
            s.AppendLine("LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id)");
            s.AppendLine("LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id)");
            s.AppendLine("LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id)");
       
            // ED25 is EfrsbDemand narrowed to item_type 6 and message_type 25, joined by item_id
            // to the claim. If more than one such row matches a claim, that claim appears once per
            // row.
            s.AppendLine("LEFT JOIN (SELECT id, message_number, message_date, message_efrsb_identity , item_id FROM EfrsbDemand WHERE item_type = 6 AND message_type = 25) AS ED25 ON ED25.item_id=CC.claim_id)");
            s.AppendLine(LEFT_JOIN_ED26_TEXT);

            return s.ToString();
        }

        /// <summary>
        /// Adds one AND condition per active filter. Where a condition has a placeholder, the
        /// matching parameter is added to cmd at the same moment, so calling this twice on one
        /// command adds each parameter twice. With no active filters it returns an empty builder.
        /// </summary>
        private static StringBuilder GetFilterWhere(IDbCommand cmd, QueryInfo query)
        {
            var s = new StringBuilder();

            if (query.FilterModel.ClaimDateFilter.HasValue)
            {
                // Claims without a receipt date always pass the date filter; for the others the
                // date must be on or after ClaimDateFilter.
                s.AppendWithAnd("(CC.receipt_date IS NULL OR CC.receipt_date >= @receipt_date)");
                DBCommandsHelper.AddParameterWithValue(cmd, "@receipt_date", DbType.DateTime, query.FilterModel.ClaimDateFilter);
            }

            if (!string.IsNullOrEmpty(query.FilterModel.ProcedureFilter))
            {
                // Matches the filter text anywhere inside "debtor name, procedure short name". The
                // text goes through FixMaSqlLikeString before being wrapped in % signs.
                s.AppendWithAnd("D.name & \", \" & P.shortname LIKE @procedure_name");
                DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_name", DbType.String, "%" + query.FilterModel.ProcedureFilter.FixMaSqlLikeString() + "%");
            }

            if (!string.IsNullOrEmpty(query.FilterModel.CreditorFilter))
            {
                // The full name is built only for contacts whose type_id equals the fixed GUID. It
                // is the last name, then the first and middle names, each with one leading space
                // when not NULL or empty; for example "L", "F", NULL gives "L F". Any other type
                // is matched on lastname alone.
                s.AppendWithAnd("IIF(C.type_id = '{00000001-0000-0000-0000-000000000000}',C.lastname+IIF(C.firstname IS NULL OR C.firstname=\"\", \"\", \" \"+C.firstname)+ IIF(C.middlename IS NULL OR C.middlename=\"\", \"\", \" \"+C.middlename) ,C.lastname) LIKE @c_fullname");
                DBCommandsHelper.AddParameterWithValue(cmd, "@c_fullname", DbType.String, "%" + query.FilterModel.CreditorFilter.FixMaSqlLikeString() + "%");
            }

            if (query.FilterModel.ReceivingCreditorDemandFilter != ReceivingCreditorDemandFilterType.None)
            {
                // A message counts as published only when both its number and its date are set, so
                // NotPublished is the exact negation of Published.
                if (query.FilterModel.ReceivingCreditorDemandFilter == ReceivingCreditorDemandFilterType.NotPublished)
                    s.AppendWithAnd("(ED25.message_number IS NULL OR ED25.message_date IS NULL)");
                else if (query.FilterModel.ReceivingCreditorDemandFilter == ReceivingCreditorDemandFilterType.Published)
                    s.AppendWithAnd("(ED25.message_number IS NOT NULL AND ED25.message_date IS NOT NULL)");
            }

            if (query.FilterModel.ClaimReviewSentFilter != OBVEVO.Domain.CreditorClaim.ClaimReviewSent.None)
            {
                // The enum's integer value is placed straight into the SQL, so each
                // ClaimReviewSent value other than None must equal a stored review_sent
                // code.
                s.AppendWithAnd(string.Format("CC.review_sent = {0}", (int)query.FilterModel.ClaimReviewSentFilter));
            }

            if (query.FilterModel.CreditorsDemandRegisteredFilter != CreditorsDemandRegisteredFilterType.None)
            {
                // NotPublished and Published test ED26 the same way the ED25 filter above does.
                // NotIncluded ignores ED26 and keeps only claims whose include is false.
                switch (query.FilterModel.CreditorsDemandRegisteredFilter)
                {
                    case CreditorsDemandRegisteredFilterType.NotPublished:
                        s.AppendWithAnd("(ED26.message_number IS NULL OR ED26.message_date IS NULL)");
                        break;
                    case CreditorsDemandRegisteredFilterType.Published:
                        s.AppendWithAnd("(ED26.message_number IS NOT NULL AND ED26.message_date IS NOT NULL)");
                        break;
                    case CreditorsDemandRegisteredFilterType.NotIncluded:
                        s.AppendWithAnd("CC.include = false");
                        break;
                    default:
                        break;
                }
            }

            return s;
        }

        /// <summary>
        /// An offset above zero switches to the query that skips that many rows; offset 0 uses the
        /// plain TOP query. Any failure, whether SQL or mapping, is rethrown as
        /// ApplicationException with the original as the inner exception.
        /// </summary>
        public override List<TabItemInfo> GetTabItems(QueryInfo query)
        {
            try
            {
                using (var cmd = (query.FilterModel.Offset > 0) ? GetOffsetListCommand(this.Conn, query) : GetListCommand(this.Conn, query))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        return DataMapController.GetTabItems(reader);
                    }
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_ITEMS_EXCEPTION_TEXT, e);
            }
        }

        /// <summary>
        /// The scalar is unboxed as int and widened to long. Any other boxed type throws
        /// InvalidCastException, which is wrapped like any other failure.
        /// </summary>
        public override long GetItemsTotalCount(QueryInfo query)
        {
            try
            {
                using (var cmd = GetItemsTotalCountCommand(this.Conn, query))
                {
                    return (int)cmd.ExecuteScalar();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_COUNT_ITEMS_EXCEPTION_TEXT, e);
            }
        }

        /// <summary>
        /// Returns the first Limit rows of the filtered, sorted set. Limit is formatted into the
        /// text, not passed as a parameter.
        /// </summary>
        private static IDbCommand GetListCommand(IDbConnection conn, QueryInfo query)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine(string.Format("SELECT TOP {0} *", query.FilterModel.Limit));
            s.AppendLine("FROM (SELECT");
            s.AppendLine(DAOCreditorClaimTab.SelectFileds);
            s.AppendLine("FROM " + GetFrom());
            // Base condition repeated in every builder here. It keeps only root claims (claim_id
            // equals root_id) with queue outside 10–15 and not 100, not denied, and status NULL. A
            // claim must also be either not included, or included with no exclusion date and
            // reason, and at least one of its ED25 and ED26 messages must lack a number or date.
            // Lists, counts and id lists agree only while all copies of this text stay identical.
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
              + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));

            DAOCreditorClaimTab.AddSort(s, query);

            s.AppendLine(")");

            cmd.CommandText = s.ToString();
            return cmd;
        }

        /// <summary>
        /// Pages by exclusion. The inner subquery Table2 takes the first Offset claim ids under the
        /// same WHERE and sort; the outer query LEFT JOINs it, keeps only rows with no match, and
        /// TOP Limit takes the next rows. With Offset 40 and Limit 20, the first 40 ids in sort
        /// order are excluded and rows 41–60 are returned.
        /// </summary>
        private static IDbCommand GetOffsetListCommand(IDbConnection conn, QueryInfo query)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine(string.Format("SELECT TOP {0} *", query.FilterModel.Limit));
            s.AppendLine("FROM (SELECT");
            s.AppendLine(DAOCreditorClaimTab.SelectFileds);
            s.AppendLine("FROM (" + GetFrom() + ")");
            s.AppendLine("LEFT JOIN ( ");
            s.AppendLine(string.Format("SELECT TOP {0} *", query.FilterModel.Offset));
            s.AppendLine("FROM (SELECT CC.claim_id");
            // В подзапрос выбираем claim_id и пишем для него критерии сортировки 
            s.AppendLine("FROM " + GetFrom());
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
              + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            // The procedure and filter conditions are appended twice, here for Table2 and again
            // for the outer WHERE. Each parameter is therefore added to cmd twice, in the same
            // order its placeholders appear in the text.
            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query)).AppendLine();

            DAOCreditorClaimTab.AddSort(s, query);

            // Closes the inner SELECT and the LEFT JOIN subquery; the parenthesis opened by FROM
            // (SELECT is closed at the end.
            s.AppendLine(")) AS Table2 ON Table2.claim_id = CC.claim_id");
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
                + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));

            // Keeps only rows whose claim id is not among the first Offset ids, which is what
            // skips them.
            s.AppendWithAnd("Table2.claim_id IS NULL").AppendLine();

            DAOCreditorClaimTab.AddSort(s, query);

            s.AppendLine(")");
            cmd.CommandText = s.ToString();
            return cmd;
        }

        /// <summary>
        /// Uses the same FROM and WHERE as the list queries but no sort, so the count matches the
        /// set the pages are cut from.
        /// </summary>
        private static IDbCommand GetItemsTotalCountCommand(IDbConnection conn, QueryInfo query)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine("SELECT COUNT(*) ");
            s.AppendLine("FROM " + GetFrom());
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
               + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));

            cmd.CommandText = s.ToString();
            return cmd;
        }

        public override long GetCountAboutReceiving(QueryInfo query)
        {
            try
            {
                using (var cmd = GetCountAboutReceivingCommand(this.Conn, query))
                {
                    return (int)cmd.ExecuteScalar();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_COUNT_ITEMS_ABOUT_RECEIVING_EXCEPTION_TEXT, e);
            }
        }

        private static IDbCommand GetCountAboutReceivingCommand(IDbConnection conn, QueryInfo query)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine("SELECT COUNT(*) ");
            s.AppendLine("FROM " + GetFrom());
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
               + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));
            // Narrows the base set to claims whose ED25 message still lacks a number or date.
            s.AppendWithAnd("(ED25.message_number IS NULL OR ED25.message_date IS NULL)");

            cmd.CommandText = s.ToString();
            return cmd;
        }

        public override long GetCountAboutInclusion(QueryInfo query)
        {
            try
            {
                using (var cmd = GetCountAboutInclusionCommand(this.Conn, query))
                {
                    return (int)cmd.ExecuteScalar();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_COUNT_ITEMS_ABOUT_INCLUSION_EXCEPTION_TEXT, e);
            }
        }

        private static IDbCommand GetCountAboutInclusionCommand(IDbConnection conn, QueryInfo query)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine("SELECT COUNT(*) ");
            s.AppendLine("FROM " + GetFrom());
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
                + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));
            // Narrows the base set to included claims whose ED26 message still lacks a number or
            // date.
            s.AppendWithAnd("(ED26.message_number IS NULL OR ED26.message_date IS NULL)");
            s.AppendWithAnd("CC.include = true");

            cmd.CommandText = s.ToString();
            return cmd;
        }

        /// <summary>
        /// The command comes from GetDeniedInclusionInRegisterCommand, and the affected-row count
        /// from ExecuteNonQuery is discarded.
        /// </summary>
        public override void SetDeniedInclusionInRegister(Guid claimId)
        {
            try
            {
                using (var cmd = DAOCreditorClaimTab.GetDeniedInclusionInRegisterCommand(this.Conn, claimId))
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_SET_DENiED_INCLUSION_IN_REGISTER_EXCEPTION_TEXT, e);
            }
        }

        public override List<Guid> GetTotalListClaimId(QueryInfo query, bool isCreditorsDemandRegistered)
        {
            try
            {
                using (var cmd = GetTotalListClaimIdCommand(this.Conn, query, isCreditorsDemandRegistered))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        return DataMapController.GetListClaimId(reader);
                    }
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_TOTAL_LIST_CLAIM_ID_EXCEPTION_TEXT, e);
            }
        }

        /// <summary>
        /// Selects only claim_id, which DataMapController.GetListClaimId needs because it reads
        /// every column as a Guid.
        /// </summary>
        private static IDbCommand GetTotalListClaimIdCommand(IDbConnection conn, QueryInfo query, bool isCreditorsDemandRegistered)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine("SELECT CC.claim_id");
            s.AppendLine("FROM " + GetFrom());
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
              + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));

            // When true, only included claims are returned; when false, every claim that passes
            // the filters is returned.
            if (isCreditorsDemandRegistered)
            s.AppendWithAnd("CC.include = true");

            DAOCreditorClaimTab.AddSort(s, query);

            cmd.CommandText = s.ToString();
            return cmd;
        }

        /// <summary>
        /// Returns null when the claim does not pass the base WHERE and current filters, because
        /// the reader then has no rows.
        /// </summary>
        public override TabItemInfo GetTabItem(QueryInfo query, Guid claimId)
        {
            try
            {
                using (var cmd = GetTabItemCommand(this.Conn, query, claimId))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        return DataMapController.GetTabItem(reader);
                    }
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(GET_ITEM_EXCEPTION_TEXT, e);
            }
        }

        private static IDbCommand GetTabItemCommand(IDbConnection conn, QueryInfo query, Guid claimId)
        {
            var cmd = conn.CreateCommand();
            var s = new StringBuilder();

            s.AppendLine("SELECT");
            s.AppendLine(DAOCreditorClaimTab.SelectFileds);
            s.AppendLine("FROM " + GetFrom());
            s.AppendLine("WHERE CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
             + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)");

            s.AppendWithAnd(DAOCreditorClaimTab.GetProcedureWhere(cmd, query));
            s.AppendWithAnd(GetFilterWhere(cmd, query));

            // The claim id parameter is added after the procedure and filter parameters, matching
            // the order of their placeholders in the text.
            s.AppendWithAnd("CC.claim_id = @claim_id");
            DBCommandsHelper.AddParameterWithValue(cmd, "@claim_id", DbType.Guid, claimId);

            DAOCreditorClaimTab.AddSort(s, query);

            cmd.CommandText = s.ToString();
            return cmd;
        }
    }
}
