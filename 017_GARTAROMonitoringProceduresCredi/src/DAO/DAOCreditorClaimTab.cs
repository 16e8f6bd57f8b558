/*
 * Supplies the shared SQL pieces that concrete claim-tab data classes build on, and declares the
 * operations those classes must implement. GetFrom gives the joined table list and WHERE_CLAIM the
 * base row condition. GetProcedureWhere gives the filter conditions together with their
 * parameters, AddSort gives the ORDER BY clause, and SelectFileds and COUNT_TEXT give the column
 * lists. GetFrom leaves out the FROM keyword and GetProcedureWhere leaves out WHERE, so callers
 * assemble the final statement. GetDeniedInclusionInRegisterCommand builds the one update
 * statement but does not run it.
 */
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using System;
using GARTARO.MonitoringProcedures.CreditorClaim.Exntensions;
using GARTARO.MonitoringProcedures.CreditorClaim.Models;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.Seed.Enums;
using GARTARO.MonitoringProcedures.CreditorClaim.Interfaces;

namespace GARTARO.MonitoringProcedures.CreditorClaim.DAO
{
    public abstract class DAOCreditorClaimTab : IDAOCreditorClaimTab
    {
        /// <summary>
        /// Message texts, one for each operation as the constant names say.
        /// </summary>
        public const string GET_ITEMS_EXCEPTION_TEXT
            = "Произошла ошибка при попытке получить данные о требованиях";
        public const string GET_COUNT_ITEMS_EXCEPTION_TEXT
            = "Произошла ошибка при попытке получить количество данных";
        public const string GET_COUNT_ITEMS_ABOUT_RECEIVING_EXCEPTION_TEXT
            = "Произошла ошибка при попытке получить количество данных без сообщения о получении";
        public const string GET_COUNT_ITEMS_ABOUT_INCLUSION_EXCEPTION_TEXT
            = "Произошла ошибка при попытке получить количество данных без сообщения о включении";
        public const string GET_SET_DENiED_INCLUSION_IN_REGISTER_EXCEPTION_TEXT
            = "Произошла ошибка при попытке установить отказ во включении в требовании";
        public const string GET_TOTAL_LIST_CLAIM_ID_EXCEPTION_TEXT
            = "Произошла ошибка при попытке получить требования";
        public const string GET_ITEM_EXCEPTION_TEXT
            = "Произошла ошибка при попытке получить данные о требовании";
        public const string COUNT_TEXT = "COUNT(*)";
        /// <summary>
        /// The alias letters set here are the ones that the joins, WHERE_CLAIM, the select list and
        /// the sort fields all refer to.
        /// </summary>
        public const string CC_TEXT = "CreditorClaim AS CC";
        public const string LEFT_JOIN_CR_TEXT = "LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id";
        public const string LEFT_JOIN_C_TEXT = "LEFT JOIN Contact AS C ON C.contact_id = CR.contact_id";
        /// <summary>
        /// MP joins through CR, and M, P and D join through MP. The join order in GetFrom must
        /// therefore keep CR before MP, and MP before M, P and D.
        /// </summary>
        public const string LEFT_JOIN_MP_TEXT = "LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = CR.manproc_id";
        public const string LEFT_JOIN_M_TEXT = "LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id";
        public const string LEFT_JOIN_P_TEXT = "LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id";
        public const string LEFT_JOIN_D_TEXT = "LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id";
        /// <summary>
        /// Both EfrsbDemand subqueries filter on item_type 6 and differ only by message_type, 25 or
        /// 26. Each is joined per claim on item_id and supplies the ED25 or ED26 columns.
        /// </summary>
        public const string LEFT_JOIN_ED25_TEXT
            = "LEFT JOIN (SELECT id, message_number, message_date, message_efrsb_identity , item_id FROM EfrsbDemand WHERE item_type = 6 AND message_type = 25) AS ED25 ON ED25.item_id=CC.claim_id";
        public const string LEFT_JOIN_ED26_TEXT
            = "LEFT JOIN (SELECT id, message_number, message_date, message_efrsb_identity , item_id FROM EfrsbDemand WHERE item_type = 6 AND message_type = 26) AS ED26 ON ED26.item_id=CC.claim_id";
        /// <summary>
        /// Keeps rows that meet all of these: claim_id equals root_id; the registry queue is below
        /// 10 or above 15, and is not 100; the claim is not denied and has no status; it is either
        /// not included or has no exclusion date and reason; and ED25 or ED26 still lacks a number
        /// or a date. Example: queue 12 is dropped, while queue 9 or 20 passes.
        /// </summary>
        public const string WHERE_CLAIM
            = "CC.claim_id = CC.root_id AND (CR.queue < 10 OR CR.queue > 15) AND CR.queue <> 100 AND CC.is_denied = false "
            + "AND CC.status IS NULL AND (CC.include = false OR (CC.exclude_date IS NULL AND CC.exclude_reason IS NULL))"
            + "AND (ED25.message_number IS NULL OR ED25.message_date IS NULL OR ED26.message_number IS NULL OR ED26.message_date IS NULL)";

        /// <summary>
        /// Joins the aliased columns into one select list. Each alias carries its table prefix,
        /// such as cc_ or ed25_.
        /// </summary>
        public static string SelectFileds => string.Join(", ", selectFileds);
        /// <summary>
        /// One entry holds two columns, P.procedure_id and P.shortname, and string.Join still
        /// yields a valid comma-separated list from it.
        /// </summary>
        public static readonly IEnumerable<string> selectFileds =
            new List<string>{
                "MP.manproc_id AS mp_manproc_id",
                "D.deptor_id AS d_deptor_id",
                "D.name AS d_name",
                "P.procedure_id AS p_procedure_id, P.shortname AS p_shortname",
                "M.lastname AS m_lastname",
                "M.firstname AS m_firstname",
                "M.middlename AS m_middlename",
                "C.type_id AS c_type_id",
                "C.firstname AS c_firstname",
                "C.lastname AS c_lastname",
                "C.middlename AS c_middlename",
                "C.shortname AS c_shortname",
                "CC.claim_id AS cc_claim_id",
                "CC.claim_sum AS cc_claim_sum",
                "CC.receipt_date AS cc_receipt_date",
                "CC.include AS cc_include",
                "CC.date_in AS cc_date_in",
                "CC.review_sent AS cc_review_sent",
                "CC.commitment AS cc_commitment" ,
                "ED25.id AS ed25_id",
                "ED25.message_number AS ed25_message_number",
                "ED25.message_date AS ed25_message_date",
                "ED25.message_efrsb_identity AS ed25_message_efrsb_identity" ,
                "ED26.id AS ed26_id",
                "ED26.message_number AS ed26_message_number",
                "ED26.message_date AS ed26_message_date",
                "ED26.message_efrsb_identity AS ed26_message_efrsb_identity"
            };
        
        /// <summary>
        /// Implemented by derived classes, which get their shared SQL text from the static helpers
        /// below.
        /// </summary>
        public abstract List<TabItemInfo> GetTabItems(QueryInfo query);
        public abstract long GetItemsTotalCount(QueryInfo query);
        public abstract long GetCountAboutReceiving(QueryInfo query);
        public abstract long GetCountAboutInclusion(QueryInfo query);
        public abstract void SetDeniedInclusionInRegister(Guid claimId);
        public abstract List<Guid> GetTotalListClaimId(QueryInfo query, bool isCreditorsDemandRegistered);
        public abstract TabItemInfo GetTabItem(QueryInfo query, Guid claimId);

        /// <summary>
        /// Starts with the aliased CreditorClaim table rather than with FROM, and puts each join on
        /// its own line.
        /// </summary>
        public static string GetFrom()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(CC_TEXT + " ");
            sb.AppendLine(LEFT_JOIN_CR_TEXT);
            sb.AppendLine(LEFT_JOIN_C_TEXT);
            sb.AppendLine(LEFT_JOIN_MP_TEXT);
            sb.AppendLine(LEFT_JOIN_M_TEXT);
            sb.AppendLine(LEFT_JOIN_P_TEXT);
            sb.AppendLine(LEFT_JOIN_D_TEXT);
            sb.AppendLine(LEFT_JOIN_ED25_TEXT);
            sb.AppendLine(LEFT_JOIN_ED26_TEXT);
            return sb.ToString();
        }

        /// <summary>
        /// Returns only the AND-joined filter text, which is empty when no filter is set. It adds
        /// each matching parameter to cmd as it goes, so the text must be used in that same
        /// command.
        /// </summary>
        public static StringBuilder GetProcedureWhere(IDbCommand cmd, QueryInfo query)
        {
            var sb = new StringBuilder();
            if (query.FilterModel.ManagerId != null)
            {
                sb.AppendWithAnd("MP.manager_id = @manager_id");
                DBCommandsHelper.AddParameterWithValue(cmd, "@manager_id", DbType.Guid, query.FilterModel.ManagerId.Value);
            }
            if (query.FilterModel.ProcedureTypeId != null)
            {
                sb.AppendWithAnd("MP.procedure_id = @procedure_id");
                DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_id", DbType.Guid, query.FilterModel.ProcedureTypeId.Value);
            }
            // Any ShowProcedures value other than All filters on MP.closed. The parameter is true
            // only for OnlyClosed, so every other value selects rows where closed is false.
            if (query.FilterModel.ShowProcedures != ProceduresCloseTypes.All)
            {
                sb.AppendWithAnd("MP.closed = @closed");
                DBCommandsHelper.AddParameterWithValue(cmd, "@closed", DbType.Boolean, query.FilterModel.ShowProcedures == ProceduresCloseTypes.OnlyClosed);
            }
            return sb;
        }

        /// <summary>
        /// Builds the sort list in a fixed priority, whatever order the user picked the columns in,
        /// and appends ORDER BY to cmdText only when at least one sort is set. Example:
        /// ProcedureSort Ascending with CreditorSort Descending gives " ORDER BY D.name ASC,
        /// P.shortname ASC, C.lastname DESC". The list is also returned without ORDER BY.
        /// </summary>
        public static StringBuilder AddSort(StringBuilder cmdText, QueryInfo query)
        {
            var sortFields = new StringBuilder();
            AddSort(sortFields, query.SortModel.ProcedureSort, "D.name");
            AddSort(sortFields, query.SortModel.ProcedureSort, "P.shortname");
            AddSort(sortFields, query.SortModel.CreditorSort, "C.lastname");
            AddSort(sortFields, query.SortModel.ReceivingCreditorDemandSort, "ED25.message_number");
            AddSort(sortFields, query.SortModel.ClaimReviewSentSort, "CC.review_sent");
            AddSort(sortFields, query.SortModel.CreditorsDemandRegisteredSort, "CC.date_in");
            if (sortFields.Length > 0) cmdText.Append(" ORDER BY ").Append(sortFields).AppendLine();
            return sortFields;
        }

        /// <summary>
        /// Every value other than Ascending maps to DESC. None never reaches this method from
        /// AddSort.
        /// </summary>
        public static string GetSortText(SortOrder sort) => sort == SortOrder.Ascending ? "ASC" : "DESC";

        /// <summary>
        /// Skips fields whose order is None, so they add neither text nor a comma.
        /// </summary>
        public static void AddSort(StringBuilder sb, SortOrder sort, string str)
        {
            if (sort == SortOrder.None) return;
            sb.AppendWithComma(str + " " + GetSortText(sort));
        }

        /// <summary>
        /// Creates the command and its claim_id parameter, but leaves execution and disposal to the
        /// caller. The update marks the claim as denied and sets include to false.
        /// </summary>
        public static IDbCommand GetDeniedInclusionInRegisterCommand(IDbConnection conn, Guid claimId)
        {
            var cmd = conn.CreateCommand();
            cmd.CommandText = "UPDATE CreditorClaim SET is_denied = true, include = false WHERE claim_id = @claim_id";
            DBCommandsHelper.AddParameterWithValue(cmd, "@claim_id", DbType.Guid, claimId);
            return cmd;
        }
    }
}
