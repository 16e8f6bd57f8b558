/*
 * Loads insolvency procedure records together with their manager and debtor data from the database
 * and hands them to a derived class that does the document, dialog and file work through the
 * abstract members. Procedure lists come from one fixed procedure id or from a paged text search,
 * and the pg and non-pg dialects each get their own SQL. Each row loaded records its debtor id,
 * manager id, court document id and start date in _idStore, keyed by procedure id. The public
 * string-id methods parse the id, look these values up in the store and call the Guid-based
 * abstract overloads, so a procedure must be loaded before those methods can find it. The object
 * is exposed over .NET Remoting, and its lease is kept alive by a sponsor until Dispose.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Remoting;
using valvinia.db;
using log4net;
using qualavik.obledor.seed;

namespace valvinia.mod.obledor.bind_gartaro
{
    /// <summary>
    /// Derived classes supply the abstract operations, while this base class handles the SQL, the
    /// id cache and the remoting lifetime.
    /// </summary>
    public abstract class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable
    {
        /// <summary>
        /// The Remoting infrastructure calls this when the object is first marshaled. Each call on
        /// the object extends the lease by 30 seconds, and expiry is asked of the registered
        /// sponsor.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            ILease lease = base.InitializeLifetimeService() as ILease;
            // Lease properties can only be set while the lease is still in the Initial state, so a
            // lease that is already active is returned unchanged.
            if (lease.CurrentState == LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromSeconds(30);
                lease.RenewOnCallTime = TimeSpan.FromSeconds(30);
                // Registering the sponsor lets the lease be renewed when it would expire between
                // calls, which stops the proxy from being disconnected while the object is still
                // in use.
                lease.Register(_sponsor);
            }
            return lease;
        }

        #region Rights

        /// <summary>
        /// Guid-based hooks implemented by the derived class. The public string overloads below
        /// validate the string id, resolve related ids from _idStore and then delegate to these.
        /// </summary>
        public abstract string Записать_заявку_в_СКБ_в_ФХ(string filePath);
        protected abstract string Добавить_Копию_Паспорта_АУ(Guid managerId);
        protected abstract string Добавить_Копию_Суд_Акта(Guid manprocId, Guid managerId, Guid? manprocDocId = null, DateTime? startProcedureDate = null);
        protected abstract string Добавить_Копию_Паспорта_Должника(Guid debtorId, Guid managerId);
        /// <summary>
        /// Takes the court document id and procedure start date that were cached for the procedure.
        /// Both can be null when Дополнить_процедуру falls back to the model's own fields.
        /// </summary>
        protected abstract string Получить_путь_до_судебного_акта(Guid manprocId, Guid? manprocDocId = null, DateTime? startProcedureDate = null);
        protected abstract string Записать_ПДН_в_СКБ_в_ФХ(Guid managerId, string filePath);
        /// <summary>
        /// Receives the stored ELK values. A non-null return is written back to the Manager row by
        /// the public overload, and a null return leaves the database untouched.
        /// </summary>
        protected abstract УчетныеДанныеЕЛК Редактировать_данные_ЕЛК(bool hasELK, string email, string phone);
        protected abstract РеквизитыАУ Редактировать_Реквизиты_АУ(Guid managerId);
        protected abstract РеквизитыДолжника Редактировать_Реквизиты_Должника(Guid manprocId, Guid managerId);
        protected abstract РеквизитыПроцедуры Редактировать_Реквизиты_Процедуры(Guid manprocId);
        protected abstract string Путь_до_паспорта_должник(Guid debtorId, Guid managerId);
        protected abstract string Путь_до_паспорта_АУ(Guid managerId);
        protected abstract string Путь_до_ПДН_СКБ_АУ(Guid managerId);
        protected abstract void Открыть_счета_должника(Guid manprocId);
        #endregion

        public abstract void Отправить_метку_статистики(МеткиСтатистики mark);

        public abstract void Открыть_инструкцию();

        public abstract void Отправить_заявку(string path, string[] managersLastNames);

        /// <summary>
        /// Procedure whose list is loaded by Получить_список_процедур. In the pro edition, its
        /// cached manager id also limits the search results.
        /// </summary>
        protected readonly Guid _currentManProcId;
        /// <summary>
        /// When true, every search query adds a manager_id filter.
        /// </summary>
        private readonly bool _isProEdition;
        private readonly IConnection _connection;
        /// <summary>
        /// Maps a procedure id to (debtor id, manager id, court document id, start date). Entries
        /// are only added and never replaced, so the first row loaded for an id wins.
        /// </summary>
        private readonly IDictionary<Guid, (Guid, Guid, Guid?, DateTime?)> _idStore = new Dictionary<Guid, (Guid, Guid, Guid?, DateTime?)>();
        /// <summary>
        /// The same connection object also serves as the SQL dialect helper that builds expressions
        /// and aliases.
        /// </summary>
        private IDialect _d => _connection;
        private readonly ILog _log = LogManager.GetLogger("Tested_over_gartaro_db");

        public Tested_over_gartaro_db(IConnection connection, Guid currentManProcId, bool isProEdition, IntPtr? ownerHandle = null)
        {
            // The owner handle is stored as given and returned unchanged by GetMainOwner.
            _connection = connection;
            _mainOwner = ownerHandle;
            _isProEdition = isProEdition;
            _currentManProcId = currentManProcId;
        }

        /// <summary>
        /// One sponsor per instance. Dispose flips its flag to stop renewals.
        /// </summary>
        private Sponsor _sponsor = new Sponsor();
        /// <summary>
        /// Answers the lease manager's renewal requests: it extends the lease by RenewOnCallTime
        /// (30 seconds) until it is told to break.
        /// </summary>
        private class Sponsor : ISponsor
        {
            public bool IsNeedBreak;
            public TimeSpan Renewal(ILease lease)
            {
                // Set by Dispose. Returning TimeSpan.Zero means the lease is not extended, so the
                // object is disconnected once the lease expires.
                if (IsNeedBreak)
                    return TimeSpan.Zero;
                if (lease == null)
                    return TimeSpan.Zero;
                return lease.RenewOnCallTime;
            }
        }

        private readonly IntPtr? _mainOwner;

        /// <summary>
        /// Returns the handle passed to the constructor, or null when none was given.
        /// </summary>
        public IntPtr? GetMainOwner()
        {
            return _mainOwner;
        }

        public DateTime GetNow()
        {
            return valvinia.bend.safe.DateTime.Now;
        }

        #region Получение списка процедур

        /// <summary>
        /// Column list shared by every procedure query. The aliases are the names FillByDbRows and
        /// RowMapper read back; for example, open_proc_court_doc_id is read as doc_id. Renaming an
        /// alias here breaks that mapping.
        /// </summary>
        private string SelectProcedureFields => $"\r\n" +
            $"                        mp.manproc_id AS {_d.e("manproc_id")},\r\n" +
            $"                        mp.manager_id AS {_d.e("manager_id")},\r\n" +
            $"                        mp.deptor_id AS {_d.e("deptor_id")},\r\n" +
            $"                        mp.verdict_id AS {_d.e("verdict_id")},\r\n" +
            $"                        mp.verdict_def_id AS {_d.e("verdict_def_id")},\r\n" +
            $"                        mp.procedure_start AS {_d.e("procedure_start")},\r\n" +
            $"                        mp.proc_start_resolute AS {_d.e("proc_start_resolute")},\r\n" +
            $"                        mp.manager_email AS {_d.e("manager_email")},\r\n" +
            $"                        mp.procedure_id AS {_d.e("procedure_id")},\r\n" +
            $"                        mp.open_proc_court_doc_id AS {_d.e("doc_id")},\r\n" +
            $"                        \r\n" +
            $"                        pl.shortname AS {_d.e("shortname")},\r\n" +
            $"                        \r\n" +
            $"                        m.lastname AS {_d.e("m_lastname")},\r\n" +
            $"                        m.firstname AS {_d.e("m_firstname")},\r\n" +
            $"                        m.middlename AS {_d.e("m_middlename")},\r\n" +
            $"                        m.sex AS {_d.e("m_sex")},\r\n" +
            $"                        m.inn AS {_d.e("m_inn")},\r\n" +
            $"                        m.email AS {_d.e("m_email")},\r\n" +
            $"                        m.celphone AS {_d.e("m_celphone")},\r\n" +
            $"                        m.phone AS {_d.e("m_phone")},\r\n" +
            $"                        m.a_index AS {_d.e("m_a_index")},\r\n" +
            $"                        m.a_region AS {_d.e("m_a_region")},\r\n" +
            $"                        m.a_city AS {_d.e("m_a_city")},\r\n" +
            $"                        m.a_address AS {_d.e("m_a_address")},\r\n" +
            $"                        m.has_elk_skb AS {_d.e("m_has_elk_skb")},\r\n" +
            $"                        m.email_elk_skb AS {_d.e("m_email_elk_skb")},\r\n" +
            $"                        m.phone_elk_skb AS {_d.e("m_phone_elk_skb")},\r\n" +
            $"                        m.sign_image AS {_d.e("m_sign_image")},\r\n" +
            $"                        \r\n" +
            $"                        d.last_name AS {_d.e("last_name")},\r\n" +
            $"                        d.first_name AS {_d.e("first_name")},\r\n" +
            $"                        d.middle_name AS {_d.e("middle_name")},\r\n" +
            $"                        d.fullname AS {_d.e("fullname")},\r\n" +
            $"                        d.sex AS {_d.e("sex")},\r\n" +
            $"                        d.inn AS {_d.e("inn")},\r\n" +
            $"                        d.post_index AS {_d.e("post_index")},\r\n" +
            $"                        d.region1 AS {_d.e("region1")},\r\n" +
            $"                        d.city AS {_d.e("city")},\r\n" +
            $"                        d.a_address AS {_d.e("a_address")},\r\n" +
            $"                        d.passport_series AS {_d.e("passport_series")},\r\n" +
            $"                        d.passport_number AS {_d.e("passport_number")},\r\n" +
            $"                        d.passport_given AS {_d.e("passport_given")},\r\n" +
            $"                        d.passport_code AS {_d.e("passport_code")},\r\n" +
            $"                        d.passport_date AS {_d.e("passport_date")},\r\n" +
            $"                        d.date_birth AS {_d.e("date_birth")},\r\n" +
            $"                        d.place_birth AS {_d.e("place_birth")}";

        /// <summary>
        /// Loads one procedure with its procedure type, manager and debtor through inner joins, so
        /// a procedure missing any of these rows returns nothing. The same text runs on both
        /// dialects, which is why the joins keep the nested parentheses.
        /// </summary>
        private string ProcedureByManprocIdCommandText => $"\r\n" +
            $"                    SELECT\r\n" +
            $"                    {SelectProcedureFields}\r\n" +
            $"                    FROM ((ManagerProcedure mp\r\n" +
            $"                    INNER JOIN ProcedureList AS pl ON mp.procedure_id = pl.procedure_id)\r\n" +
            $"                    INNER JOIN Manager AS m ON mp.manager_id = m.manager_id)\r\n" +
            $"                    INNER JOIN Deptor AS d ON mp.deptor_id = d.deptor_id\r\n" +
            $"                    WHERE mp.manproc_id = @manproc_id";

        /// <summary>
        /// Loads the current procedure, fills the id cache through FillByDbRows, then sets each
        /// item's file paths through Дополнить_процедуру. Errors are logged rather than thrown, so
        /// a failure returns an empty array, or whatever was added before the failure.
        /// </summary>
        public РеквизитыПроцедуры[] Получить_список_процедур()
        {
            var procedures = new List<РеквизитыПроцедуры>();
            try
            {
                IList<object> rows = null;
                using (_connection)
                {
                    // The "B" format passes the id as a string in braces, e.g.
                    // {00000000-0000-0000-0000-000000000000}.
                    rows = _connection.execute_query(ProcedureByManprocIdCommandText, new {
                        manproc_id = _currentManProcId.ToString("B")
                    });
                }
                FillByDbRows(procedures, rows);
                // Runs after FillByDbRows, so Дополнить_процедуру finds the ids it needs in
                // _idStore.
                procedures.ForEach((РеквизитыПроцедуры r) => Дополнить_процедуру(r));
            }
            catch (Exception e)
            {
                _log.Error($"При получении списка процедур произошла ошибка: {e.Message}", e);
            }
            return procedures.ToArray();
        }

        /// <summary>
        /// Inserted in front of the closed-flag test together with a trailing AND, so the WHERE
        /// clause stays valid in both editions.
        /// </summary>
        private string ByManagerForPro => $"mp.manager_id = @manager_id";

        /// <summary>
        /// Only procedures whose own type or parent type is one of these two ids are returned by
        /// the search.
        /// </summary>
        private static readonly string[] _proceduresForSelect = new[]
        {
            "{0000000A-0000-0000-0000-000000000000}",
            "{00000009-0000-0000-0000-000000000000}"
        };

        /// <summary>
        /// Chooses the SQL by dialect: "pg" gets LIMIT/OFFSET, and every other value of rdbms()
        /// gets the TOP-based form.
        /// </summary>
        private string ProceduresByQueryCommandText(int limit, int offset)
        {
            
            if (_connection.rdbms() != "pg")
            {
                return ProceduresByQueryMA(limit, offset);
            }
            return ProceduresByQueryPG(limit, offset);
        }

        private string ProceduresByQueryPG(int limit, int offset)
        {
            return $@"
                        SELECT
                        {SelectProcedureFields}
                        FROM ManagerProcedure mp
                        INNER JOIN ProcedureList AS pl ON mp.procedure_id = pl.procedure_id
                        INNER JOIN Manager AS m ON mp.manager_id = m.manager_id
                        INNER JOIN Deptor AS d ON mp.deptor_id = d.deptor_id
                        WHERE 
                            {(_isProEdition ? $"{ByManagerForPro} AND " : string.Empty)}
                            {_d.is_false("mp.closed")}
                            AND (
                                {_d.in_list("mp.procedure_id", _proceduresForSelect)}
                                OR
                                {_d.in_list("pl.parent_id", _proceduresForSelect)}
                            )
                            AND (
                                mp.verdict_id ILIKE '%' || @query || '%'
                                {""}
                                OR d.fullname ILIKE '%' || @query || '%'
                                {""}
                                OR d.inn ILIKE '%' || @query || '%'
                                {""}
                                OR pl.shortname ILIKE '%' || @query || '%'
                                OR pl.readablename ILIKE '%' || @query || '%'
                            )
                        ORDER BY mp.procedure_start DESC LIMIT {limit} OFFSET {offset}
                        ";
        }

        /// <summary>
        /// Uses LIKE with + concatenation and emulates paging with TOP. Ordering adds manproc_id
        /// DESC as a tiebreak, so the inner and outer queries below agree on which rows come first.
        /// </summary>
        private string ProceduresByQueryMA(int limit, int offset)
        {
            // The first page needs no skipping, so a single TOP query is enough.
            if (offset == 0)
            {
                return
                                $@"SELECT TOP {limit}
                                    {SelectProcedureFields}
                                FROM ((ManagerProcedure mp
                                    INNER JOIN ProcedureList AS pl ON mp.procedure_id = pl.procedure_id)
                                    INNER JOIN Manager AS m ON mp.manager_id = m.manager_id)
                                    INNER JOIN Deptor AS d ON mp.deptor_id = d.deptor_id
                                    WHERE
                                        {(_isProEdition ? $"{ByManagerForPro} AND " : string.Empty)}
                                        {_d.is_false("mp.closed")}
                                        AND (
                                            {_d.in_list("mp.procedure_id", _proceduresForSelect)}
                                            OR
                                            {_d.in_list("pl.parent_id", _proceduresForSelect)}
                                        )
                                        AND (
                                            mp.verdict_id LIKE '%' + @query + '%'
                                            OR d.fullname LIKE '%' + @query + '%'
                                            OR d.inn LIKE '%' + @query + '%'
                                            OR pl.shortname LIKE '%' + @query + '%'
                                            OR pl.readablename LIKE '%' + @query + '%'
                                        )
                                    ORDER BY mp.procedure_start DESC, mp.manproc_id DESC";
            }
            // Selects the ids of the first offset rows under the same filter and order, i.e. every
            // row on the earlier pages.
            var embeddedQuery = string.Format(@"
                            SELECT TOP {0}
                                mp.manproc_id as manproc_id
                            FROM ((ManagerProcedure mp
                                INNER JOIN ProcedureList AS pl ON mp.procedure_id = pl.procedure_id)
                                INNER JOIN Manager AS m ON mp.manager_id = m.manager_id)
                                INNER JOIN Deptor AS d ON mp.deptor_id = d.deptor_id
                            WHERE 
                                {1}
                                {2}
                                AND (
                                    {3}
                                    OR
                                    {4}
                                )
                                AND (
                                    mp.verdict_id LIKE '%' + @query + '%'
                                    OR d.fullname LIKE '%' + @query + '%'
                                    OR d.inn LIKE '%' + @query + '%'
                                    OR pl.shortname LIKE '%' + @query + '%'
                                    OR pl.readablename LIKE '%' + @query + '%'
                                )
                            ORDER BY mp.procedure_start DESC, mp.manproc_id DESC",
                offset,
                _isProEdition ? $"{ByManagerForPro} AND " : string.Empty,
                _d.is_false("mp.closed"),
                _d.in_list("mp.procedure_id", _proceduresForSelect),
                _d.in_list("pl.parent_id", _proceduresForSelect));
                // Left-joins the earlier pages' ids and keeps only unmatched rows, then takes TOP
                // limit. For example, with offset 40 and limit 20, the inner query takes ids 1–40
                // of the ordering and the outer query returns rows 41–60.
                return string.Format(@"SELECT TOP {0}
                                    {1}
                                FROM (((ManagerProcedure mp
                                    LEFT JOIN ({2}) as ExcludeIds ON ExcludeIds.manproc_id = mp.manproc_id) 
                                    INNER JOIN ProcedureList AS pl ON mp.procedure_id = pl.procedure_id)
                                    INNER JOIN Manager AS m ON mp.manager_id = m.manager_id)
                                    INNER JOIN Deptor AS d ON mp.deptor_id = d.deptor_id
                                    WHERE
                                        ExcludeIds.manproc_id IS NULL
                                        AND
                                        {3}
                                        {4}
                                        AND (
                                            {5}
                                            OR
                                            {6}
                                        )
                                        AND (
                                            mp.verdict_id LIKE '%' + @query + '%'
                                            OR d.fullname LIKE '%' + @query + '%'
                                            OR d.inn LIKE '%' + @query + '%'
                                            OR pl.shortname LIKE '%' + @query + '%'
                                            OR pl.readablename LIKE '%' + @query + '%'
                                        )
                                    ORDER BY mp.procedure_start DESC, mp.manproc_id DESC",
                                    limit,SelectProcedureFields, embeddedQuery,
                                    _isProEdition ? $"{ByManagerForPro} AND " : string.Empty,
                                    _d.is_false("mp.closed"),
                                    _d.in_list("mp.procedure_id", _proceduresForSelect),
                                    _d.in_list("pl.parent_id", _proceduresForSelect));
        }

        /// <summary>
        /// Paged text search over open procedures. It fills the id cache but, unlike
        /// Получить_списка_процедур, does not call Дополнить_процедуру, so the path fields stay as
        /// RowMapper set them. Any failure is logged and yields an empty array.
        /// </summary>
        public РеквизитыПроцедуры[] Поиск_процедур(string query, int pageIndex, int pageSize)
        {
            var procedures = new List<РеквизитыПроцедуры>();
            _log.Debug($"Поиск процедур по строке. Параметр query: '{query}'");

            try
            {
                IList<object> rows = null;
                object queryParams;
                // The pro edition needs the manager id of the current procedure from _idStore. If
                // Получить_список_процедур has not loaded it yet, the indexer throws, the error is
                // logged and the result is empty.
                if (_isProEdition)
                {
                    queryParams = new
                    {
                        manager_id = _idStore[_currentManProcId].Item2,
                        query = query
                    };
                }
                else
                {
                    queryParams = new
                    {
                        query = query
                    };
                }

                using (_connection)
                {
                    // The offset is a row count: pageIndex 2 with pageSize 20 skips 40 rows and
                    // returns up to 20.
                    rows = _connection.execute_query(
                        ProceduresByQueryCommandText(pageSize, pageIndex * pageSize),
                        queryParams);
                }
                FillByDbRows(procedures, rows);
            }
            catch (Exception e)
            {
                _log.Error($"При поиске процедур по строке: \"{query}\" произошла ошибка: {e.Message}", e);
            }

            _log.Debug($"Количество найденных процедур: {procedures.Count}");
            return procedures.ToArray();
        }

        #endregion
        #region ППО

        /// <summary>
        /// Idempotent. After the first call, it only returns.
        /// </summary>
        public void Dispose()
        {
            if (_isDisposed)
                return;
            _connection?.Dispose();
            // Stops the sponsor from renewing, so the remoting lease lapses and the proxy is
            // released.
            _sponsor.IsNeedBreak = true;
            _isDisposed = true;
        }

        bool _isDisposed;

        /// <summary>
        /// Rejects a non-GUID string with ArgumentException before delegating to the derived class.
        /// </summary>
        public string Добавить_Копию_Паспорта_АУ(string managerId)
        {
            if (!Guid.TryParse(managerId, out var guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(managerId));
            return Добавить_Копию_Паспорта_АУ(guid);
        }

        public string Добавить_Копию_Паспорта_Должника(string manprocId)
        {
            if (!Guid.TryParse(manprocId, out Guid guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            // A string that parses as a GUID but was never loaded by FillByDbRows is also rejected
            // with ArgumentException.
            if (!_idStore.TryGetValue(guid, out var epItem))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            // Only the debtor and manager ids are needed for the debtor's passport copy.
            var (deptorId, managerId, _, _) = epItem;
            return Добавить_Копию_Паспорта_Должника(deptorId, managerId);
        }

        public string Добавить_Копию_Суд_Акта(string manprocId)
        {
            if (!Guid.TryParse(manprocId, out Guid guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            if (!_idStore.TryGetValue(guid, out var epItem))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            // The court act needs the cached document id and start date, either of which may be
            // null.
            var (_, managerId, epDocId, epStart) = epItem;
            return Добавить_Копию_Суд_Акта(guid, managerId, epDocId, epStart);
        }

        public string Записать_ПДН_в_СКБ_в_ФХ(string managerId, string filePath)
        {
            if (!Guid.TryParse(managerId, out Guid guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(managerId));
            return Записать_ПДН_в_СКБ_в_ФХ(guid, filePath);
        }

        #endregion

        #region Для окна "Данные ЕЛК"

        private string ELKQuery => $@"SELECT
                                        {_d.e("has_elk_skb")},
                                        {_d.e("email_elk_skb")},
                                        {_d.e("phone_elk_skb")}
                                    FROM
                                        Manager
                                    WHERE
                                        manager_id = @manager_id";

        private string UpdateELKQuery => $@"UPDATE
                                                Manager
                                            SET
                                                {_d.e("has_elk_skb")} = @has_elk_skb,
                                                {_d.e("email_elk_skb")} = @email_elk_skb,
                                                {_d.e("phone_elk_skb")} = @phone_elk_skb
                                            WHERE
                                                manager_id = @manager_id;";

        /// <summary>
        /// Reads the manager's current ELK flag, e-mail and phone, lets the derived class edit them
        /// and saves the result. It returns null without calling the editor when the manager row is
        /// missing.
        /// </summary>
        public УчетныеДанныеЕЛК Редактировать_данные_ЕЛК(string managerId)
        {
            if (!Guid.TryParse(managerId, out var guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(managerId));

            IList<dynamic> rows = null;

            using (_connection)
            {
                rows = _connection.execute_query(ELKQuery, new { manager_id = guid });
            }

            if (rows == null || rows.Count < 1)
            {
                return null;
            }

            // RowMapper converts the raw column values, which can differ by driver, into bool and
            // string.
            bool hasELK = RowMapper.GetBoolValue(rows[0].has_elk_skb);
            string email = RowMapper.GetStringValue(rows[0].email_elk_skb);
            string phone = RowMapper.GetStringValue(rows[0].phone_elk_skb);

            // A null result leaves the stored values unchanged and is passed back to the caller as
            // is.
            var result = Редактировать_данные_ЕЛК(hasELK, email, phone);
            if (result != null)
            {
                using (_connection)
                {
                    _connection.execute_query_get_affected_rows(
                        UpdateELKQuery,
                        new
                        {
                            has_elk_skb = Convert.ToSByte(result.ЕстьЛК),
                            email_elk_skb = result.Email,
                            phone_elk_skb = result.Телефон,
                            manager_id = guid
                        });
                }
                _log.Info($"Модуль ROSA: Отредактировали данные ЕЛК в ПАО \"Совкомбанк\" у АУ с ID: {guid:B}");
            }

            return result;
        }

        #endregion

        #region Для окна "Сопутствующая информация"

        public РеквизитыАУ Редактировать_Реквизиты_АУ(string managerId)
        {
            if (!Guid.TryParse(managerId, out var guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(managerId));
            return Редактировать_Реквизиты_АУ(guid);
        }

        /// <summary>
        /// The manager id comes from the cache, not from the caller, so the procedure must have
        /// been loaded first.
        /// </summary>
        public РеквизитыДолжника Редактировать_Реквизиты_Должника(string manprocId)
        {
            if (!Guid.TryParse(manprocId, out Guid guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            if (!_idStore.TryGetValue(guid, out var epItem))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            var (_, managerId, _, _) = epItem;
            return Редактировать_Реквизиты_Должника(guid, managerId);
        }

        public РеквизитыПроцедуры Редактировать_Реквизиты_Процедуры(string manprocId)
        {
            if (!Guid.TryParse(manprocId, out Guid guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            return Редактировать_Реквизиты_Процедуры(guid);
        }

        public void Открыть_счета_должника(string manprocId)
        {
            if (!Guid.TryParse(manprocId, out var guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));
            Открыть_счета_должника(guid);
        }

        #endregion

        /// <summary>
        /// Rereads one procedure from the database. Here the id is bound as a Guid, not as a "B"
        /// string.
        /// </summary>
        public РеквизитыПроцедуры Получить_актуальные_данные_процедуры(string manprocId)
        {
            if (!Guid.TryParse(manprocId, out var manprocid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(manprocId));

            var procedures = new List<РеквизитыПроцедуры>();

            IList<object> rows = null;

            using (_connection)
            {
                rows = _connection.execute_query(ProcedureByManprocIdCommandText, new { manproc_id = manprocid });
            }
            // FillByDbRows only adds ids not already cached, so for a procedure loaded earlier,
            // Дополнить_процедуру still uses the earlier cached ids and dates.
            FillByDbRows(procedures, rows);
            // With no matching row, FirstOrDefault gives null and Дополнить_процедуру returns
            // null.
            return Дополнить_процедуру(procedures.FirstOrDefault());
        }

        #region Получение информации для окна "Процедура"

        /// <summary>
        /// Fills in the file paths for the court act, the manager's passport and application, and
        /// the debtor's passport. It returns the same model instance, or null for a null model.
        /// </summary>
        public РеквизитыПроцедуры Дополнить_процедуру(РеквизитыПроцедуры model)
        {
            if (model == null)
                return null;
            // An unparsable ama_Id leaves guid as Guid.Empty, which is then used for the lookup
            // and the court act path.
            Guid.TryParse(model.ama_Id, out var guid);
            Guid deptorId, managerId;
            Guid? docId = null;
            DateTime? epStart = null;
            // Cached ids from the query rows take precedence over the string fields on the model.
            if (_idStore.ContainsKey(guid))
            {
                (deptorId, managerId, docId, epStart) = _idStore[guid];
            }
            else
            {
                // Fallback for models not in the cache: the ids come from the model's strings
                // (Guid.Empty if unparsable), and the document id stays null.
                Guid.TryParse(model.ama_debtorId, out deptorId);
                Guid.TryParse(model.ama_managerId, out managerId);

                // The start date is taken only when ДатаПризнанияБанкротом parses as a date;
                // otherwise it stays null.
                if (DateTime.TryParse(model.ДатаПризнанияБанкротом, out DateTime procedureStartDate))
                    epStart = procedureStartDate;
            }
            model.ПутьСудебныйАкт = Получить_путь_до_судебного_акта(guid, docId, epStart);
            // Assumes the model already has its РеквизитыАУ and РеквизитыДолжника objects, as
            // RowMapper builds them.
            model.РеквизитыАУ.ПутьСканПаспорта = Путь_до_паспорта_АУ(managerId);
            model.РеквизитыАУ.ПутьЗаявление = Путь_до_ПДН_СКБ_АУ(managerId);
            model.РеквизитыДолжника.ПутьСканПаспорта = Путь_до_паспорта_должник(deptorId, managerId);
            return model;
        }
        #endregion

        #region Для окна "Менеджер"

        /// <summary>
        /// Plain column names with no aliasing, read back by name in Получить_актуальные_данные_АУ.
        /// </summary>
        private string ManagerByManagerId => $@"
                    SELECT
                        manager_id,
                        lastname,
                        firstname,
                        middlename,
                        sex,
                        inn,
                        email,
                        celphone,
                        phone,
                        a_index,
                        a_region,
                        a_city,
                        a_address,
                        has_elk_skb,
                        email_elk_skb,
                        phone_elk_skb,
                        sign_image
                    FROM Manager
                    WHERE manager_id = @manager_id";

        /// <summary>
        /// Builds a fresh РеквизитыАУ from the Manager row, including address, ELK credentials,
        /// signature image and file paths. The manager is expected to exist: with no row, row stays
        /// null and the first member read fails at runtime.
        /// </summary>
        public РеквизитыАУ Получить_актуальные_данные_АУ(string managerId)
        {
            if (!Guid.TryParse(managerId, out var guid))
                throw new ArgumentException("Невозможно преобразовать заданный параметр к типу GUID.", nameof(managerId));

            dynamic row = null;
            using (_connection)
            {
                var rows = _connection.execute_query(ManagerByManagerId, new { manager_id = guid });
                row = rows != null ? rows.FirstOrDefault() : null;
            }

            var value = new РеквизитыАУ();
            value.ama_id = RowMapper.GetStringValue(row.manager_id);
            value.Фамилия = RowMapper.GetStringValue(row.lastname);
            value.Имя = RowMapper.GetStringValue(row.firstname);
            value.Отчество = RowMapper.GetStringValue(row.middlename);
            // The second argument is the value RowMapper.GetBoolValue receives for this column;
            // ELK below passes false.
            value.Пол = RowMapper.GetBoolValue(row.sex, true);
            value.ИНН = RowMapper.GetStringValue(row.inn);
            value.Email = RowMapper.GetStringValue(row.email);
            // Mobile and landline are combined into one value by RowMapper.GetPhoneValue.
            value.Телефон = RowMapper.GetPhoneValue(row.celphone, row.phone);
            // Путь до паспорта АУ
            value.ПутьСканПаспорта = Путь_до_паспорта_АУ(guid);
            value.ПутьЗаявление = Путь_до_ПДН_СКБ_АУ(guid);

            var address = new Адрес();
            address.Индекс = RowMapper.GetStringValue(row.a_index);
            address.Регион = RowMapper.GetStringValue(row.a_region);
            address.Город = RowMapper.GetStringValue(row.a_city);
            address.УлицаДомКвартира = RowMapper.GetStringValue(row.a_address);
            value.Адрес = address;

            var credentials = new УчетныеДанныеЕЛК();
            credentials.ЕстьЛК = RowMapper.GetBoolValue(row.has_elk_skb, false);
            credentials.Email = RowMapper.GetStringValue(row.email_elk_skb);
            credentials.Телефон = RowMapper.GetStringValue(row.phone_elk_skb);
            value.УчетныеДанныеЕЛК = credentials;

            // The signature image is read as raw bytes.
            value.ПодписьАУ = RowMapper.GetBytesValue(row.sign_image);
            return value;
        }

        #endregion

        #region Данные запроса

        /// <summary>
        /// Maps each row to a РеквизитыПроцедуры and records its related ids in _idStore. The rows
        /// must be non-null. Because the dynamic values are assigned directly to Guid and DateTime
        /// variables, the driver must return those types or the runtime binder throws.
        /// </summary>
        private IList<РеквизитыПроцедуры> FillByDbRows(IList<РеквизитыПроцедуры> list, IList<object> rows)
        {
            if (list == null)
            {
                list = new List<РеквизитыПроцедуры>();
            }

            // Rows are dynamic, so the column aliases from SelectProcedureFields are resolved by
            // name at runtime.
            foreach (dynamic row in rows)
            {
                РеквизитыПроцедуры item = RowMapper.MapToРеквизитыПроцедуры(row);

                DateTime? procedureStart = null;

                // The resolution start date is preferred. For example, a row with both dates
                // caches proc_start_resolute, and a row with only procedure_start caches that.
                if (row.proc_start_resolute != null)
                {
                    procedureStart = row.proc_start_resolute;
                }
                else if (row.procedure_start != null)
                {
                    procedureStart = row.procedure_start;
                }

                Guid? docId = null;

                if (row.doc_id != null)
                {
                    docId = row.doc_id;
                }

                // Missing ids fall back to Guid.Empty. A row with a null manproc_id is therefore
                // cached under Guid.Empty.
                var deptorId = Guid.Empty;
                if (row.deptor_id != null)
                {
                    deptorId = row.deptor_id;
                }

                var managerId = Guid.Empty;
                if (row.manager_id != null)
                {
                    managerId = row.manager_id;
                }

                var manProcId = Guid.Empty;
                if (row.manproc_id != null)
                {
                    manProcId = row.manproc_id;
                }

                // The first tuple for an id is kept. Reloading the same procedure does not refresh
                // its cached ids or dates.
                if (!_idStore.ContainsKey(manProcId))
                    _idStore.Add(manProcId, (deptorId, managerId, docId, procedureStart));
                // The item is added even when its id was already cached, so duplicate rows still
                // appear in the list.
                list.Add(item);
            }

            return list;
        }

        #endregion
    }
}
