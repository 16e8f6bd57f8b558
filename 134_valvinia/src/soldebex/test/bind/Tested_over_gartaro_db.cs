/*
 * Serves a procedure picker and expense category pickers from the connected database, and passes
 * generated documents on to the document generator for saving to the procedure's file store.
 * GetProcedures and GetAccountCategoryNames work the same way: they collect where-conditions and a
 * dynamic parameter object, splice the conditions into SQL text, and run it on the shared
 * connection. GetLikeSqlClause picks the substring-match syntax for the current dialect. The
 * expense type and purpose lookups read category names and pass them through
 * EnsureDefaultCategory, which puts a fixed default name first when it fits the search. Procedure
 * filters come from the injected filter and are read on every call.
 */
using valvinia.db;
using valvinia.mod;
using valvinia.mod.bind_gartaro;
using valvinia.mod.soldebex.bind_gartaro;
using torlavan.models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Dynamic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;

namespace valvinia.soldebex.test.bind {
    public partial class Tested_over_gartaro_db : System.MarshalByRefObject, valvinia.mod.soldebex.bind_gartaro.IМетоды, valvinia.mod.bind_gartaro.IГенератор_документов, System.IDisposable {
        private const string MeetingAnnouncementType = "2";
        private const string DateFormat = "dd.MM.yyyy";
        private const string KommersantInn = "7707120552";
        private const string KommersantPayerFallback = "ЗАО «Коммерсантъ. Издательский Дом»";
        private const int AccountingTypeOutcome = 2;
        private const int QueueCurrentFirst = 11;
        private const int AccountGroupOwnFoundsAU = 0;
        private const int AccountGroupDebtorsFounds = 1;
        private const string AccountGroupMain = "MAIN_ACCOUNT";
        protected IConnection m_connection;
        /// <summary>
        /// Both accessors return the same connection object, one typed as IConnection for queries
        /// and one as IDialect.
        /// </summary>
        private IConnection c { get { return m_connection; } }
        private IDialect d { get { return m_connection; } }

        private readonly IKommersantHeaderProvider _kommersantHeaderProvider;
        private readonly IProcedureFilter _procedureFilter;
        private readonly IFunctionMarker _functionMarker;
        private readonly IDocumentGenerator _documentGenerator;

        public Tested_over_gartaro_db(IConnection connection,
            IKommersantHeaderProvider kommersantHeaderProvider,
            IProcedureFilter procedureFilter,
            IFunctionMarker functionMarker,
            IDocumentGenerator documentGenerator) {
            m_connection = connection;
            _kommersantHeaderProvider = kommersantHeaderProvider;
            _procedureFilter = procedureFilter;
            _functionMarker = functionMarker;
            _documentGenerator = documentGenerator;
        }

        public void Dispose() {

        }

        /// <summary>A document the module generated for a procedure it already knows goes to that procedure's file store as is.</summary>
        public virtual void учесть_сгенерированный_документ(IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI = false) {
            // Passes the path and HTML body straight to the document generator with null as the
            // last argument; nothing is stored here.
            _documentGenerator.сохранение_документа_в_фх(процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, file_body_html, null);
        }

        private string GetSqlGuidParameter(IConnection connection, string paramName, Guid value) {
            if (connection.rdbms() == "mdb")
                return "{" + value.ToString() + "}";

            return paramName;
        }

        private string GetDate(DateTime? date) {
            if (date == null) return null;
            return date.Value.ToString("yyyy-MM-dd");
        }

        private string GetLikeSqlClause(IConnection connection, string queryParamName) {
            if (String.Equals(connection.rdbms(), "pg", StringComparison.InvariantCultureIgnoreCase)) {
                return "ilike " + "'%' || " + queryParamName + " || '%'";
            } else {
                return "like " + "\"%\" & " + queryParamName + " & \"%\"";
            }
        }
        public virtual torlavan.models.Procedure GetProcedures(string manager_inn, string query) {
            var nameFilters = new List<string>();
            dynamic ps = new ExpandoObject();

            // A null query becomes empty and adds no name condition. A non-empty query is
            // lowercased before it is stored as the parameter.
            query = (query ?? string.Empty).ToLower();

            if (!string.IsNullOrEmpty(query)) {
                nameFilters.Add("d.name " + GetLikeSqlClause(c, "@query"));
                ps.query = query;
            }
            if (_procedureFilter.FilterByProcedureTypeId != null) {
                nameFilters.Add("mp.procedure_id = @procedure_type_id");
                ps.procedure_type_id = _procedureFilter.FilterByProcedureTypeId.Value;
            }
            if (_procedureFilter.FilterByManagerId != null) {
                nameFilters.Add("mp.manager_id = @procedure_manager_id");
                ps.procedure_manager_id = _procedureFilter.FilterByManagerId.Value;
            }

            // All adds no condition and OnlyOpen adds closed = False. Any other value adds closed
            // = True.
            if (_procedureFilter.LoadProceduresByClosed != ProceduresCloseTypes.All) {
                if (_procedureFilter.LoadProceduresByClosed == ProceduresCloseTypes.OnlyOpen) {
                    nameFilters.Add("mp.closed = False");
                } else {
                    nameFilters.Add("mp.closed = True");
                }
            }

            var nameFilter = String.Empty;
            // With no conditions the where clause is left out. Otherwise they are joined with
            // "and", so a query plus a manager id gives "where d.name like ... and mp.manager_id =
            // @procedure_manager_id".
            if (nameFilters.Count > 0) {
                nameFilter = "where " + String.Join(" and ", nameFilters);
            }

            // The first join is wrapped in parentheses because mdb SQL requires nested parentheses
            // when a query has more than one join. Rows come back with the latest procedure start
            // first.
            var sql = $@"
            select
                mp.manproc_id as manproc_id,
                d.name as deptor_name,
                p.shortname as procedure_shortname
            from
                (ManagerProcedure mp 
                inner join Deptor d ON d.deptor_id = mp.deptor_id)
                inner join ProcedureList p ON p.procedure_id = mp.procedure_id
            {nameFilter}
            order by
                mp.procedure_start desc
            ;";

            var results = c.execute_query(sql, (object)ps);

            // Each row becomes an item whose id is manproc_id as text and whose label is
            // "shortname, debtor name".
            return new torlavan.models.Procedure {
                results = results.Select(r => new ProcedureItem {
                    id = r.manproc_id.ToString(),
                    text = String.Format("{0}, {1}", r.procedure_shortname, r.deptor_name)
                }).ToList()
            };

        }
        public virtual torlavan.models.ExpenseType GetExpenseTypes(string query) {
            const string defaultDebtorPublicationCategory = "Расходы на опубликование сообщений в газетах";
            // Expense types are categories of type "E". Purposes below use "D".
            var names = GetAccountCategoryNames("E", query);
            names = EnsureDefaultCategory(names, defaultDebtorPublicationCategory, query);
            return new torlavan.models.ExpenseType {
                results = names.Select(name => new ExpenseTypeItem { id = name, text = name }).ToList()
            };
        }

        public virtual torlavan.models.ExpensePurpose GetExpensePurposes(string query) {
            const string defaultDebtorPublicationPurpose = "Опубликование сведений";
            var names = GetAccountCategoryNames("D", query);
            names = EnsureDefaultCategory(names, defaultDebtorPublicationPurpose, query);
            return new torlavan.models.ExpensePurpose {
                results = names.Select(name => new ExpensePurposeItem { id = name, text = name }).ToList()
            };
        }

        /// <summary>
        /// Drops blank and duplicate names. Then, if the query is empty or occurs in the default
        /// name (case-insensitive), and the list does not already hold the default, the default is
        /// inserted first. For example, names ["Почта", "", "Почта"] with query "свед" give
        /// ["Опубликование сведений", "Почта"]. The query "почта" leaves out the default.
        /// </summary>
        private static IEnumerable<string> EnsureDefaultCategory(IEnumerable<string> names, string defaultName, string query) {
            var list = names == null
                ? new List<string>()
                : names.Where(n => !string.IsNullOrWhiteSpace(n)).Distinct().ToList();

            if (string.IsNullOrWhiteSpace(defaultName)) {
                return list;
            }

            // The query is trimmed here but not in the SQL lookup, so surrounding spaces affect
            // the database match but not the default check.
            var queryTrimmed = (query ?? string.Empty).Trim();
            if ((queryTrimmed.Length == 0 || defaultName.IndexOf(queryTrimmed, StringComparison.OrdinalIgnoreCase) >= 0)
                && !list.Any(n => string.Equals(n, defaultName, StringComparison.OrdinalIgnoreCase))) {
                list.Insert(0, defaultName);
            }

            return list;
        }

        private IEnumerable<string> GetAccountCategoryNames(string categoryType, string query) {
            query = (query ?? string.Empty).ToLower();

            // The category_type condition is always present, so the where clause is never empty.
            var nameFilters = new List<string>() {
                "ac.category_type = @category_type"
            };

            dynamic ps = new ExpandoObject();
            ps.category_type = categoryType;

            if (!string.IsNullOrEmpty(query)) {
                nameFilters.Add("ac.category_name " + GetLikeSqlClause(c, "@query"));
                ps.query = query;
            }

            var nameFilter = "where " + String.Join(" and ", nameFilters);

            var sql = $@"
            select
                ac.category_name as category_name
            from
                AccountCategory ac
            {nameFilter}
            order by
                ac.category_name
            ;";

            var results = c.execute_query(sql, (object)ps);
            // The projection is deferred, so rows are cast to strings only when the caller
            // enumerates them. EnsureDefaultCategory does this once through ToList.
            return results.Select(r => (string)r.category_name);
        }
    }
}
