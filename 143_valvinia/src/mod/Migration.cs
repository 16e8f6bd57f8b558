/*
 * Brings a database schema up to date from SQL scripts embedded in the executing assembly. Script
 * files under prefix + "mdb." named Number_Name.sql become steps sorted by Number. Each step, when
 * run, loads the same file name under prefix + rdbms and executes its statements one by one.
 * актуализировать_схему_данных reads the numbers already listed in the migration table and runs
 * only the steps whose Number is missing; this class only reads that table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using valvinia.db;
using System.Data;
using log4net;
using valvinia.wbi;
using System.Reflection;
using System.IO;

namespace valvinia.mod
{
    public class Migration
    {
        private static ILog log = LogManager.GetLogger(typeof(Migration));

        /// <summary>
        /// Number stays text for both sorting and matching against the table. Steps therefore sort
        /// numerically only when the numbers have equal width, for example "002" before "010".
        /// </summary>
        public class step
        {
            public string Number;
            public string Name;
            public Action<string/*rdbms*/, IDbConnection/*con*/> up;
        }

        public static IEnumerable<step> load_steps_from_resourses(string prefix)
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            string[] rnames = assembly.GetManifestResourceNames();
            // Discovery always scans the mdb set of names; the rdbms chosen at run time only picks
            // which folder's file of the same name is executed.
            string etalon_prefix = prefix + "mdb."; //rdbms for name

            // The query is deferred, so resources are listed and parsed each time the result is
            // enumerated.
            return from rname in rnames
                   where rname.StartsWith(etalon_prefix) && rname.EndsWith(".sql")
                   let fname = rname.Substring(etalon_prefix.Length)
                   select ((Func<step>)(() =>
                   {
                       // For "0003_add_index.sql", '_' sits at 4 and the '.' after it at 14,
                       // giving Number "0003" and Name "add_index". A name with no '_', or no '.'
                       // after it, yields null and is filtered out.
                       int Number_end = fname.IndexOf("_");
                       if (-1 != Number_end)
                       {
                           int Name_end = fname.IndexOf(".", Number_end);
                           if (-1 != Name_end)
                           {
                               string Number = fname.Substring(0, Number_end);
                               string Name = fname.Substring(Number_end + 1, Name_end - Number_end - 1);
                               step result = new step();
                               result.Number = Number;
                               result.Name = Name;
                               // The script text is loaded only when up is called, from prefix +
                               // rdbms + "." + fname.
                               result.up = (rdbms, connection) => execute(connection, LoadResourceSqlStatements(prefix, rdbms, fname));
                               return result;
                           }
                       }
                       return null;
                   }))() into s
                   where s != null
                   orderby s.Number
                   select s;
        }

        /// <summary>
        /// Splits on every ';', trims each piece, drops empty ones and re-appends the ';'. For
        /// example, "create a; ;insert b;" gives "create a;" and "insert b;".
        /// </summary>
        public static IEnumerable<string> LoadResourceSqlStatements(string prefix, string rdbms, string resource_name)
        {
            string script = LoadTextResource(prefix + rdbms + "." + resource_name);
            return from st in script.Split(';')
                   let st_2 = st.Trim()
                   where !string.IsNullOrEmpty(st_2)
                   select st_2 + ";";
        }

        /// <summary>
        /// A missing resource gives a null stream, and the StreamReader constructor throws on it.
        /// </summary>
        private static string LoadTextResource(string resource_name)
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            using (Stream stream = assembly.GetManifestResourceStream(resource_name))
            {
                using (StreamReader reader = new StreamReader(stream))
                {
                    return reader.ReadToEnd();
                }
            }
        }


        public static void актуализировать_схему_данных(string connection_string, string migration_table_name, string resource_prefix)
        {
            IEnumerable<step> migrations = load_steps_from_resourses(resource_prefix);
            актуализировать_схему_данных(connection_string, migration_table_name, migrations);
        }

        /// <summary>
        /// One connection, opened here, serves the table read and every step. Steps run in the
        /// given order, and an exception from a step stops the remaining ones.
        /// </summary>
        public static void актуализировать_схему_данных(string connection_string, string migration_table_name, IEnumerable<step> migrations)
        {
            string rdbms;
            using (IDbConnection con = Connection.Create_DbConnection(connection_string, out rdbms))
            {
                con.Open();
                // Recorded numbers are compared as their ToString text against step.Number.
                ISet<string> performedMigrations = SelectMigrations(con, migration_table_name);
                foreach (var migration in migrations)
                {
                    if (!performedMigrations.Contains(migration.Number))
                    {
                        log.Debug("execute migration " + migration.Name);
                        migration.up(rdbms, con);
                    }
                }
            }
        }
        /// <summary>
        /// Only the Jet OLE DB provider text is tested for; any other connection string maps to
        /// "pg".
        /// </summary>
        public static string rdbms_by_connection_string(string connection_string)
        {
            return (-1 != connection_string.IndexOf("Provider=Microsoft.Jet.OLEDB")) ? "mdb" : "pg";
        }

        /// <summary>
        /// One command object is reused for every query, and no transaction is opened here, so
        /// statements that ran before a failure stay applied.
        /// </summary>
        public static void execute(IDbConnection con, IEnumerable<string> queries)
        {
            using (IDbCommand cmd = con.CreateCommand())
            {
                foreach (string query in queries)
                {
                    cmd.CommandText = query;
                    cmd.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// A failed read, such as when the table does not exist yet, is logged and an empty set is
        /// returned. Every step is then treated as pending.
        /// </summary>
        private static ISet<string> SelectMigrations(IDbConnection con, string migration_table_name)
        {
            HashSet<string> result = new HashSet<string>();
            try
            {
                using (IDbCommand cmd = con.CreateCommand())
                {
                    cmd.CommandText = "select MigrationNumber from " + migration_table_name + " order by MigrationNumber;";
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read()) result.Add(reader.GetValue(0).ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error("can not select from rmyf_migrations", ex);
            }
            return result;
        }
    }
}
