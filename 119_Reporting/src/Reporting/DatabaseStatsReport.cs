/*
 * Writes a row count for each table named in CountedTables to StatDB.txt in the output directory,
 * one line per list entry in list order. Each count runs as its own query on DB.g_Connection
 * through QueryRowText, whose single-row result becomes the line. The whole loop sits in one try,
 * so the first failing query, such as one for a table absent from the database, stops the
 * remaining counts and is only logged.
 */
using Tasks;
using log4net;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

namespace Reporting
{
    public class DatabaseStatsReport : ReportTask
    {
        /// <summary>
        /// Table names are inserted straight into SQL text, so each must be a valid table
        /// identifier in the database.
        /// </summary>
        private static readonly string[] CountedTables =
        {
            "Account",
            "AccountCategory",
            "AccountTransaction",
            "ActionDocument",
            "ActionList",
            "ActionStatus",
            "Assembly",
            "AssemblyRepresentative",
            "Budget",
            "BudgetItem",
            "BudgetItemType",
            "BudgetSettings",
            "Building",
            "Commitment",
            "ContactType",
            "Creditor",
            "CreditorClaim",
            "CreditorClaimHistory",
            "CreditorClaimPawn",
            "CreditorRegistry",
            "Deptor",
            "DeptorAccount",
            "DeptorContacts",
            "DeptorsDebt",
            "Document",
            "DocumentArchive",
            "DocumentGroup",
            "DocumentGroupValues",
            "DocumentParams",
            "DocumentParamValues",
            "FilterStorage",
            "Finanaliz",
            "Finanaliz_data",
            "Header",
            "ItemGroup",
            "ItemList",
            "MailIn",
            "MailOther",
            "MailOut",
            "Manager",
            "ManagerDeptor",
            "ManagerProcedure",
            "ManagerProcedureTeam",
            "Params",
            "ProcedureList",
            "SystemTable",
            "UserList",
            "UserProcedure",
            "Worker",
            "Worker"
        };

        private ILog log = LogManager.GetLogger(typeof(DatabaseStatsReport));

        public DatabaseStatsReport(string name)
            : base(name)
        {
        }

        /// <summary>
        /// Returns only the first row, its fields joined by single spaces, or an empty string when
        /// there is no row; the reader is closed on return, so the next query can use the connection.
        /// </summary>
        public string QueryRowText(string query)
        {
            IDbCommand command = DB.g_Connection.CreateCommand();
            command.CommandText = query;
            using IDataReader reader = command.ExecuteReader();
            // A reader with no rows yields an empty string, which Run still writes as a blank
            // line.
            if (reader == null || !reader.Read())
            {
                return string.Empty;
            }
            IList<string> values = new List<string>();
            for (int index = 0; index < reader.FieldCount; index++)
            {
                // The indexer returns object; a NULL field arrives as DBNull, whose ToString is an
                // empty string.
                values.Add((reader[index]).ToString());
            }
            return string.Join(" ", values.ToArray());
        }

        public override void Run()
        {
            try
            {
                using (StreamWriter streamWriter = new StreamWriter(Path.Combine(OutputDirectory, "StatDB.txt"), false, Encoding.UTF8))
                {
                    foreach (string table in CountedTables)
                    {
                        // For Account, the query returns the literal table name and its count, so
                        // a table with 42 rows writes the line "Account 42".
                        streamWriter.WriteLine(this.QueryRowText("SELECT '" + table + "' AS Таблица, Count(*) AS Количество FROM " + table));
                    }
                }
            }
            catch (Exception ex)
            {
                this.log.Error(ex);
            }
        }
    }
}
