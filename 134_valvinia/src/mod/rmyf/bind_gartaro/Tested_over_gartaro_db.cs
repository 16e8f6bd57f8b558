/*
 * Answers lookup and preparation requests over a valvinia database connection: typeahead searches
 * for debtors and bank accounts that return select2 responses, a lookup of the debtor in the
 * current manager procedure, and the building of statement parameter lists from joined debtor,
 * account and manager rows. Each query is built as SQL text through the connection's dialect
 * helpers, so top/limit, boolean and list syntax follow the database in use. The account queries
 * share one condition built from a bank-code list that is read once from configuration and then
 * cached statically for all instances. Statement preparation falls back to the current-procedure
 * lookup when no account or procedure is chosen, and the remaining interface members are empty or
 * null-returning virtual defaults.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;


using System.Collections.Specialized;
using System.Configuration;

using valvinia.db;

using valvinia.mod.rmyf;

namespace valvinia.mod.rmyf.bind_gartaro
{
    /// <summary>
    /// Deriving from MarshalByRefObject lets callers in another AppDomain use an instance by
    /// reference rather than by copy.
    /// </summary>
    public class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, valvinia.mod.bind_gartaro.IГенератор_документов, IDisposable
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Tested_over_gartaro_db));

        /// <summary>
        /// The connection doubles as the SQL dialect: both c and d below return this same object,
        /// so it must implement IDialect as well as IConnection.
        /// </summary>
        protected valvinia.db.IConnection m_connection;
        private valvinia.db.IConnection c { get { return m_connection; } }
        private valvinia.db.IDialect d { get { return m_connection; } }

        /// <summary>
        /// Calls the static settings delegate on every access, so a replaced delegate takes effect
        /// immediately for all instances.
        /// </summary>
        public virtual Dictionary<string, string> AppSettings { get { return valvinia.NameValueCollectionU.ToSerialize(m_get_settings()); } }


        protected Guid m_current_user_id;
        protected Guid m_current_manproc_id;

        public Tested_over_gartaro_db(
            valvinia.db.IConnection connection
            , Guid current_user_id
            , Guid current_manproc_id
            , Func<NameValueCollection> get_settings = null)
        {
            m_connection = connection;
            m_current_manproc_id = current_manproc_id;
            m_current_user_id = current_user_id;
            // m_get_settings is static, so passing get_settings replaces the settings source for
            // every instance in the process, not just this one; passing null leaves the current
            // source untouched.
            if (get_settings != null)
            {
                m_get_settings = get_settings;
            }
        }

        #region IMyConnectionAdapterMethods

        public virtual void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace)
        {}
        #endregion



        public valvinia.mod.rmyf.select2.Response выбрать_должников_по_строке_запроса_select2(string q)
        {
            // Splits the 20-row cap into a prefix for after select and a suffix for after order
            // by, so whichever form the dialect uses ends up in the right place.
            d.top_limit(20, out string top, out string tail_limit);
            log.Debug($"выбрать_должников_по_строке_запроса_select2 ( \"{q}\"");
            // Keeps open debtors with a 12-character INN in open procedures whose type is in the
            // allowed list. Because and binds tighter than or, a type outside both lists still
            // qualifies when its parent type (looked up in ProcedureList) is allowed.
            string sql = $@"select {top}
                mp.deptor_id as {d.e("id")}
                , d.name as {d.e("text")}
            from Deptor as d
            inner join ManagerProcedure as mp on d.deptor_id=mp.deptor_id
            where 
                    12={d.len("d.inn")} 
                and {d.is_false("d.closed")} and {d.is_false("mp.closed")} 
                and ({d.in_list("mp.procedure_id", id_procedure_for_select2)}
                     or not {d.in_list("mp.procedure_id", id_procedure_not_for_select2)}
                     and {d.in_list("(select " + d.e("parent_id") + " from ProcedureList as pl where pl.procedure_id=mp.procedure_id)", id_procedure_for_select2)} )
                and d.name like @like_mask
            order by d.name {tail_limit}
            ;";
            // Prefix match: q "Ив" becomes "Ив%". A null q gives just "%" and matches every name,
            // and any % or _ typed in q acts as a wildcard.
            string like_mask = q + "%";
            Rows rows = c.execute_query(sql, new { like_mask });
            var list_results = new List<select2.Item>();
            foreach (dynamic row in rows)
            {
                // The "B" format gives a Guid in braced form, matching the braced ids used
                // elsewhere in this class; a null column yields a null id rather than an
                // exception.
                string id; var id_o = row.id; if (id_o == null) { id = default(string); } else id = id_o.ToString("B");
                string text; var text_o = row.text; if (text_o == null) { text = default(string); } else text = text_o.ToString();

                list_results.Add(new select2.Item
                {
                    id = id
                    ,
                    text = text
                });
            }
            log.Debug($"выбрать_должников_по_строке_запроса_select2 ) {list_results.Count}");
            return new select2.Response { results = list_results };
        }

        public valvinia.mod.rmyf.select2.Item получить_должника_в_текущей_процедуре_для_select2()
        {
            log.Debug($"получить_должника_в_текущей_процедуре_для_select2 {{");
            // Same filters as the search above, narrowed to the current manager procedure;
            // d.deptor_id equals mp.deptor_id through the join, so ids agree with the search
            // results.
            string sql = $@"select 
                d.deptor_id as {d.e("id")}
                , d.name as {d.e("text")}
            from Deptor as d
            inner join ManagerProcedure as mp on d.deptor_id=mp.deptor_id
            where 
                    12={d.len("d.inn")} 
                and {d.is_false("d.closed")} and {d.is_false("mp.closed")} 
                and ({d.in_list("mp.procedure_id", id_procedure_for_select2)}
                     or not {d.in_list("mp.procedure_id", id_procedure_not_for_select2)}
                     and {d.in_list("(select " + d.e("parent_id") + " from ProcedureList as pl where pl.procedure_id=mp.procedure_id)", id_procedure_for_select2)} )
                and mp.manproc_id=@man_proc_id
            ;";
            string man_proc_id = m_current_manproc_id.ToString("B");
            List<dynamic> results = c.execute_query(sql, new { man_proc_id });
            // Zero rows and more than one row are treated alike: the caller gets null instead of
            // an arbitrary pick.
            if (1 != results.Count)
            {
                log.Debug($"получить_должника_в_текущей_процедуре_для_select2 }} return null");
                return null;
            }
            var row = results[0];
            log.Debug($"получить_должника_в_текущей_процедуре_для_select2 }} return " + row.text);
            return new select2.Item
            {
                id = row.id.ToString("B")
                ,
                text = row.text
            };
        }


        /// <summary>
        /// Lazily fills the static cache on first call. A missing or empty key, or any exception
        /// while reading, leaves the built-in list in the cache, and that fallback is cached too,
        /// so configuration is not read again in this process.
        /// </summary>
        private string[] БИК_Совкомбанк()
        {
            if (s_БИК_Совкомбанк == null)
            {
                try
                {
                    // This reads from gartaro.ConfigurationManager, not from m_get_settings, so
                    // replacing the settings delegate does not change this list.
                    var settings = gartaro.ConfigurationManager.AppSettings;
                    var key   = "valvinia.rmyf.skb_biks";
                    var value = settings[key];
                    if (!String.IsNullOrEmpty(value))
                    {
                        // Splits on ';' without trimming: "111;222" gives "111" and "222", while
                        // "111; 222" keeps the leading space in the second code.
                        s_БИК_Совкомбанк = value.Split(';');
                    }
                }
                catch (Exception ex)
                {
                    log.Error("can not read valvinia.rmyf.skb_biks", ex);
                }
                if (s_БИК_Совкомбанк == null)
                {
                    s_БИК_Совкомбанк = s_ro_БИК_Совкомбанк;
                }
            }
            return s_БИК_Совкомбанк;
        }

        private string sql_condition_c_is_Совкомбанк()
        {
            var a_БИК_Совкомбанк = БИК_Совкомбанк();

            // Doubles single quotes in each code before embedding it. With codes A and B this
            // yields the type check and (c.bank_bik='A' or c.firstname='A' or c.bank_bik='B' or
            // c.firstname='B'), the two per-code pairs joined by or plus a line break.
            return @"c.type_id='{00000006-0000-0000-0000-000000000000}' 
                    and (" + String.Join(" or\r\n", a_БИК_Совкомбанк.Select(бик => бик.Replace("'", "''")).Select(бик => $"c.bank_bik='{бик}' or c.firstname='{бик}'")) + ")";

        }

        public valvinia.mod.rmyf.select2.baccount.Response выбрать_банковские_счета_по_строке_запроса_select2(string q, string id_должника)
        {
            log.Debug($"выбрать_банковские_счета_по_строке_запроса_select2 (");
            d.top_limit(20, out string top, out string tail_limit);
            string like_mask = q + "%";
            // The text ends inside the where clause, so the optional debtor filter below can be
            // appended as "and ..." before order by.
            string sql = $@"select {top}
                ba.deptor_account_id as {d.e("id")}
                ,ba.account as {d.e("text")}
                ,d.deptor_id as {d.e("debtor_id")}
                ,d.name as {d.e("debtor_text")}
            from (DeptorAccount as ba
            inner join Deptor as d on ba.deptor_id=d.deptor_id)
            inner join Contact as c on c.contact_id=ba.account_contact_id
            where ba.account like @like_mask 
            and ({sql_condition_c_is_Совкомбанк()}) 
            ";
            string order_by = @"order by ba.account " + tail_limit;
            log.Debug($"выбрать_банковские_счета_по_строке_запроса_select2 .5");
            // A null or empty id_должника searches all debtors; otherwise the id is bound as a
            // parameter and must match the stored deptor_id.
            var rows = String.IsNullOrEmpty(id_должника)
                ? c.execute_query(sql + " " + order_by, new { like_mask })
                : c.execute_query(sql + " and d.deptor_id=@deptor_id " + order_by, new { like_mask, deptor_id=id_должника });

            var list_results = new List<select2.baccount.Item>();
            log.Debug($"выбрать_банковские_счета_по_строке_запроса_select2 .6");
            foreach (dynamic row in rows)
            {
                var id_o = row.id;
                var text_o = row.text;
                string id; if (id_o == null) { id = default(string); } else id = id_o.ToString("B");
                string text; if (text_o == null) { text = default(string); } else text = text_o.ToString();
                select2.baccount.Item new_item;
                list_results.Add(new_item = new select2.baccount.Item
                {
                    id = id
                    ,
                    text = text
                });
                // Each account carries its owning debtor, so a client choosing an account also
                // learns the debtor; null debtor columns give null fields instead of a failure.
                var debtor_id = row.debtor_id;
                var debtor_text = row.debtor_text;
                new_item.должник = new select2.Item
                {
                    id = debtor_id == null ? null : debtor_id.ToString("B")
                    ,
                    text = debtor_text == null ? null : debtor_text.ToString()
                };
            }
            log.Debug($"выбрать_банковские_счета_по_строке_запроса_select2 ) {list_results.Count}");
            return new select2.baccount.Response { results = list_results };
        }


        public List<Параметры_выписки> подготовить_параметры_выписок(valvinia.mod.rmyf.Заказ_выписок заказ)
        {
            log.Debug($"подготовить_параметры_выписок {{");
            // Returns one row for each combination of account and matching open procedure with its
            // manager, limited to procedure type {0000000A-0000-0000-0000-000000000000} and to the
            // bank-code condition, so an account can repeat when its debtor has several such
            // procedures.
            string sql = $@"select 
                  ba.account

                , d.deptor_id, d.inn as d_inn, d.ogrn as d_ogrn, d.snils as d_snils
                , d.last_name as d_lastname, d.first_name as d_firstname, d.middle_name as d_middlename

                , m.manager_id , m.inn as m_inn
                , m.lastname as m_lastname, m.firstname as m_firstname, m.middlename as m_middlename

                from (((DeptorAccount as ba
                inner join Deptor as d on ba.deptor_id=d.deptor_id)
                inner join ManagerProcedure as mp on mp.deptor_id = ba.deptor_id)
                inner join Manager as m on m.manager_id=mp.manager_id)
                inner join Contact as c on c.contact_id=ba.account_contact_id
                where {d.is_false("mp.closed")} and {d.is_false("d.closed")}
                and {d.in_list("mp.procedure_id", new[] { "{0000000A-0000-0000-0000-000000000000}" })}
                and ({sql_condition_c_is_Совкомбанк()}) 
                ";
            string order_by = " order by ba.account ";
            List<object> rows;

            // The account choice is checked first and overrides the procedure choice. It filters
            // by the account number in выбранный_счёт.text, not by its id, and выбранный_счёт must
            // be non-null here.
            if (По_счетам.выбранному == заказ.По_счетам)
            {
                var выбранный_счёт = заказ.выбранный_счёт;
                var account = выбранный_счёт.text;

                rows = c.execute_query(sql + " and ba.account=@account " + order_by, new { account });
            }
            else if (В_процедуре.всех_активных == заказ.В_процедуре)
            {
                log.Debug($"подготовить_параметры_выписок }}");
                rows = c.execute_query(sql + order_by, null);
            }
            else
            {
                // The chosen procedure's id is bound as a debtor id, matching the debtor ids that
                // the debtor search returns. When the current-procedure lookup finds no single
                // debtor, the result is an empty list and no query runs.
                var выбранный_должник = (В_процедуре.выбранной == заказ.В_процедуре)
                    ? заказ.выбранная_процедура
                    : получить_должника_в_текущей_процедуре_для_select2();

                log.Debug($"подготовить_параметры_выписок }}");
                if (выбранный_должник == null)
                {
                    rows = new List<object>();
                }
                else
                {
                    var deptor_id = выбранный_должник.id;
                    rows = c.execute_query(sql + " and d.deptor_id=@deptor_id " + order_by + ";", new { deptor_id });
                }
            }
            return параметры_выписок(rows);
        }

        /// <summary>
        /// Static so that rows obtained elsewhere can be mapped the same way. It expects the column
        /// aliases of the query above, and deptor_id and manager_id must be non-null Guids for the
        /// "B" formatting to succeed.
        /// </summary>
        public static List<Параметры_выписки> параметры_выписок(List<object> rows)
        {
            var result = new List<Параметры_выписки>();
            foreach (dynamic row in rows)
            {
                var snils = (string)row.d_snils;
                // Strips spaces and hyphens, so "123-456-789 01" becomes "12345678901"; null and
                // empty values pass through unchanged.
                snils = string.IsNullOrEmpty(snils) ? snils : snils.Replace(" ", "").Replace("-", "");

                result.Add(new Параметры_выписки()
                {
                    Номер_расчётного_счёта = row.account
                   , Должник = new Должник
                   {
                       ama_id = row.deptor_id.ToString("B")
                      , тип_лица = Тип_лица.ФЛ
                      , ИНН = row.d_inn
                      , ОГРН = row.d_ogrn
                      , СНИЛС = snils
                      , фамилия = row.d_lastname
                      , имя = row.d_firstname
                      , отчество = row.d_middlename
                   }
                   , АУ = new АУ
                   {
                       ama_id = row.manager_id.ToString("B")
                      , ИНН = row.m_inn
                      , фамилия = row.m_lastname
                      , имя = row.m_firstname
                      , отчество = row.m_middlename
                   }
                });
            }
            return result;
        }

        /// <summary>
        /// Returns null, so callers get no result unless a subclass overrides it; the same holds
        /// for the folder and proxy defaults below, where the proxy method returns false and leaves
        /// its ref arguments unchanged.
        /// </summary>
        public virtual valvinia.mod.rmyf.Результат_учёта_банковской_выписки запустить_модальный_учёт_банковской_выписки(select2.baccount.Item счёт, string с_даты, string по_дату, string текст_банковской_выписки)
        {
            return null;
        }

        public virtual string userDataFolder_для_WebView2()
        {
            return null;
        }

        public virtual bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password)
        {
            return false;
        }

        public virtual void зарегистрировать(valvinia.mod.rmyf.Событие_для_статистического_учёта событие)
        {

        }

        public virtual void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI=false)
        {

        }

        #region Поиск Exception-а
        /// <summary>
        /// Defaults to the application's own configuration settings; the constructor may replace it
        /// for the whole process.
        /// </summary>
        public static Func<NameValueCollection> m_get_settings = () => { return System.Configuration.ConfigurationManager.AppSettings; };


        /// <summary>
        /// Both procedure-type lists feed d.in_list in the two debtor queries above.
        /// </summary>
        private static readonly string[] id_procedure_for_select2 = new[] { "{0000000A-0000-0000-0000-000000000000}" };
        private static readonly string[] id_procedure_not_for_select2 = new[]{
                 "{00000001-0000-0000-0000-000000000000}"
                , "{00000002-0000-0000-0000-000000000000}"
                , "{00000003-0000-0000-0000-000000000000}"
                , "{00000004-0000-0000-0000-000000000000}"

                ,"{00000005-0000-0000-0000-000000000000}"
                ,"{00000006-0000-0000-0000-000000000000}"
                ,"{00000007-0000-0000-0000-000000000000}"
                ,"{00000004-0000-0000-0000-000000000000}"
                ,"{00000009-0000-0000-0000-000000000000}"

                ,"{0000000B-0000-0000-0000-000000000000}"
                };

        /// <summary>
        /// Fallback bank codes used when the configuration key is absent, empty or unreadable.
        /// </summary>
        private static readonly string[] s_ro_БИК_Совкомбанк = new[] { "044525987", "043469743", "044525360", "045004763" };
        private static string[] s_БИК_Совкомбанк = null;

        /// <summary>
        /// Releases nothing, including the connection, which stays with whoever passed it to the
        /// constructor.
        /// </summary>
        public void Dispose() { }

        #endregion

    }
}
