/*
 * Matches rows of an imported debtor report to procedures whose deposit actions are not finished,
 * and stores updated deposit details for them. FindDepositProcedures builds a parameterised query
 * step by step. It starts from fixed procedure ids and a reached continue or finish date, then
 * adds an equality filter for each filled field of the row. It then limits results either to the
 * configured manager or, in ProPlus mode, to a manager name split by ParseManagerName. On Npgsql
 * connections stored text is trimmed before comparing. SaveDepositInfo writes the info and its
 * finished flag back, and a procedure saved as finished no longer matches the search.
 */
using GARTARO.Data.CS;
using OBVEVO.Domain.ManagerProcedure;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Text.RegularExpressions;
using System.Linq;

namespace BankStatementImport
{
    internal class DepositProcedureRepository
    {
        private IDbConnection connection;
        /// <summary>
        /// The three procedure ids used in the IN filter. Only standard procedures with exactly
        /// these ids are searched.
        /// </summary>
        private readonly Guid rdProcedureId = new Guid("{00000009-0000-0000-0000-000000000000}");
        private readonly Guid riProcedureId = new Guid("{0000000A-0000-0000-0000-000000000000}");
        private readonly Guid udProcedureId = new Guid("{0000000B-0000-0000-0000-000000000000}");
        /// <summary>
        /// Together with isProPlus this decides the manager filter. Without ProPlus a manager id is
        /// required and every search is limited to it; with ProPlus the manager is matched by name
        /// from the report row instead.
        /// </summary>
        private Guid? managerId = null;
        private bool isProPlus = false;

        public DepositProcedureRepository(IDbConnection conn, bool isProPlus, Guid? managerId = null)
        {
            connection = conn;
            this.managerId = managerId;
            this.isProPlus = isProPlus;
        }

        /// <summary>
        /// Returns matching procedure ids paired with their deposit info. It returns an empty list
        /// when the row has no procedure name, has neither INN nor debtor name, or when non-ProPlus
        /// mode has no manager id.
        /// </summary>
        public List<KeyValuePair<Guid, InfoAboutDeposit>> FindDepositProcedures(App.DebtorContacts.DebtorReportRow row, IDbTransaction transaction = null)
        {
            if (string.IsNullOrWhiteSpace(row.ProcedureTypeName))
            {
                return new List<KeyValuePair<Guid, InfoAboutDeposit>>();
            }

            if (string.IsNullOrWhiteSpace(row.DebtorINN) && string.IsNullOrWhiteSpace(row.DebtorName))
            {
                return new List<KeyValuePair<Guid, InfoAboutDeposit>>();
            }

            // This early return guarantees managerId has a value when the non-ProPlus filter below
            // reads managerId.Value.
            if (!isProPlus && !managerId.HasValue)
            {
                return new List<KeyValuePair<Guid, InfoAboutDeposit>>();
            }

            // Created before the SQL is final so parameters can be added as each clause is
            // appended. It is disposed by the using block in the try.
            IDbCommand command = connection.CreateCommand();

            StringBuilder sql = null;
            // Only non-custom procedures whose is_deposit_actions_finished is FALSE are searched;
            // a NULL in that column does not match. Unlike the continue-first rule, either date
            // alone passes once it is on or before today.
            sql = new StringBuilder(@"
SELECT MP.manproc_id, MP.info_about_deposit
FROM ((ManagerProcedure MP
INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id)
INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id)
INNER JOIN Manager M ON M.manager_id = MP.manager_id
WHERE P.custom = FALSE AND MP.is_deposit_actions_finished = FALSE
  AND P.procedure_id IN (@rd_id, @ri_id, @ud_id)
  AND ((MP.procedure_continue IS NOT NULL AND MP.procedure_continue <= @now_date) OR (MP.procedure_finish IS NOT NULL AND MP.procedure_finish <= @now_date))
");

            // добавление параметров
            GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@rd_id", DbType.Guid, rdProcedureId);
            GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@ri_id", DbType.Guid, riProcedureId);
            GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@ud_id", DbType.Guid, udProcedureId);
            GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@now_date", DbType.DateTime, DateTime.Now.Date);

            // ИНН ДОЛЖНИКА
            if (!string.IsNullOrEmpty(row.DebtorINN))
            {
                // Every optional clause starts with AND so it extends the fixed WHERE. Each is
                // paired with its own parameter added in the same branch.
                sql.Append("  AND ");
                sql.AppendLine("  D.inn = @d_inn");

                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@d_inn", DbType.String, row.DebtorINN);
            }

            // НОМЕР ДЕЛА
            if (!string.IsNullOrEmpty(row.CaseNumber))
            {
                sql.Append("  AND ");

                // On Npgsql the stored value is trimmed, so trailing spaces in the column still
                // allow an exact match with the report value.
                if (Common.IsNpgsqlConnection(connection))
                {
                    sql.AppendLine("TRIM(MP.verdict_id) = @verdict_id");
                }
                else
                {
                    sql.AppendLine("MP.verdict_id = @verdict_id");
                }

                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@verdict_id", DbType.String, row.CaseNumber);
            }

            // ИМЯ ДОЛЖНИКА
            if (!string.IsNullOrEmpty(row.DebtorName))
            {
                sql.Append("  AND ");
                if (Common.IsNpgsqlConnection(connection))
                {
                    sql.AppendLine("TRIM(D.name) = @d_name");
                }
                else
                {
                    sql.AppendLine("D.name = @d_name");
                }

                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@d_name", DbType.String, row.DebtorName);
            }

            // НАИМЕНОВАНИЕ ПРОЦЕДУРЫ
            if (!string.IsNullOrEmpty(row.ProcedureTypeName))
            {
                // The report value may be either the short or the full procedure name. The same
                // text is therefore bound to two parameters.
                sql.Append("  AND ");
                if (Common.IsNpgsqlConnection(connection))
                {
                    sql.AppendLine("(TRIM(P.shortname) = @p_shortname OR TRIM(P.name) = @p_name)");
                }
                else
                {
                    sql.AppendLine("(P.shortname = @p_shortname OR P.name = @p_name)");
                }

                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@p_shortname", DbType.String, row.ProcedureTypeName);
                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@p_name", DbType.String, row.ProcedureTypeName);
            }

            // Менеджер для ПРО
            if (!isProPlus)
            {
                // Non-ProPlus mode always restricts results to the configured manager and ignores
                // the manager name in the row.
                sql.Append("  AND ");
                sql.AppendLine("M.manager_id = @m_manager_id");
                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@m_manager_id", DbType.Guid, managerId.Value);
            }

            // ФИО АУ
            if (isProPlus && !string.IsNullOrEmpty(row.ManagerName))
            {
                // Each name part present adds its own equality clause. A name with only two words
                // filters on last and first name only.
                StringBuilder managerFilter = new StringBuilder();
                string lastName;
                string firstName;
                string middleName;
                // A whitespace-only ManagerName passes the check above but parses to three empty
                // parts. In that case no manager clause is added.
                this.ParseManagerName(row.ManagerName, out lastName, out firstName, out middleName);

                if (!string.IsNullOrEmpty(lastName))
                {
                    managerFilter.Append("  AND ");
                    if (Common.IsNpgsqlConnection(connection))
                    {
                        managerFilter.Append("TRIM(M.lastname) = @m_lastname");
                    }
                    else
                    {
                        managerFilter.Append("M.lastname = @m_lastname");
                    }
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@m_lastname", DbType.String, lastName);
                }

                if (!string.IsNullOrEmpty(firstName))
                {
                    managerFilter.Append(" AND ");
                    if (Common.IsNpgsqlConnection(connection))
                    {
                        managerFilter.Append("TRIM(M.firstname) = @m_firstname");
                    }
                    else
                    {
                        managerFilter.Append("M.firstname = @m_firstname");
                    }
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@m_firstname", DbType.String, firstName);
                }

                if (!string.IsNullOrEmpty(middleName))
                {
                    managerFilter.Append(" AND ");
                    if (Common.IsNpgsqlConnection(connection))
                    {
                        managerFilter.Append("TRIM(M.middlename) = @m_middlename");
                    }
                    else
                    {
                        managerFilter.Append("M.middlename = @m_middlename");
                    }
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@m_middlename", DbType.String, middleName);
                }

                // Appended after all other clauses, so the name filter ANDs with them.
                sql.Append(managerFilter.ToString());
            }

            try
            {
                List<KeyValuePair<Guid, InfoAboutDeposit>> result = new List<KeyValuePair<Guid, InfoAboutDeposit>>();

                using (command)
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid manProcId = GARTARO.DBHelpers.DBCommandsHelper.ReadOrDefault<Guid>(reader, "manproc_id");
                            // A NULL column is read as an empty string so it takes the default
                            // branch below.
                            string json = GARTARO.DBHelpers.DBCommandsHelper.ReadOrDefault<string>(reader, "info_about_deposit", string.Empty);

                            if (!string.IsNullOrEmpty(json))
                            {
                                InfoAboutDeposit info = Newtonsoft.Json.JsonConvert.DeserializeObject<InfoAboutDeposit>(json);

                                // Procedures whose stored info has TransferInFavorOfAU false are
                                // dropped from the result.
                                if (info.TransferInFavorOfAU)
                                {
                                    result.Add(new KeyValuePair<Guid, InfoAboutDeposit>(manProcId, info));
                                }
                            }
                            else
                            {
                                // A procedure with no stored info is treated as transferred in
                                // favor of AU with TransferredToDeposit 25000, and is always
                                // returned.
                                InfoAboutDeposit defaultInfo = new InfoAboutDeposit();
                                defaultInfo.TransferInFavorOfAU = true;
                                defaultInfo.TransferredToDeposit = 25000;
                                result.Add(new KeyValuePair<Guid, InfoAboutDeposit>(manProcId, defaultInfo));
                            }
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                // Errors from the query or from JSON deserialization are wrapped in DAOException
                // with the original as inner exception.
                throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении процедур по заданным критериям поиска, при импорте депозитов.", ex);
            }
        }

        /// <summary>
        ///  Разбор краткой ФИО для сопоставления данных
        /// </summary>
        /// <param name="fullName"></param>
        /// <param name="lastName"></param>
        /// <param name="firstName"></param>
        /// <param name="middleName"></param>
        private void ParseManagerName(string fullName, out string lastName, out string firstName, out string middleName)
        {
            // Collapses runs of whitespace into single spaces, so splitting on ' ' below never
            // yields empty parts.
            string normalized = Regex.Replace(fullName.Trim(), @"\s+", " ");
            // Takes the first two words as last and first name, and everything after them as the
            // middle name. Example: "Last First Middle oglu-part" gives middle name "Middle
            // oglu-part"; both alternatives of the third group capture the whole remainder.
            string pattern = @"^(\S+)\s+(\S+)\s+(.+\s+(?:оглы|кызы|уулу|зы|заде|глы)|.+)$";

            Match match = Regex.Match(normalized, pattern, RegexOptions.IgnoreCase);

            if (match.Success)
            {
                lastName = match.Groups[1].Value;
                firstName = match.Groups[2].Value;
                middleName = match.Groups[3].Value;
            }
            else
            {
                // Used when the name has fewer than three words. For example, "Last F." gives
                // lastName "Last", firstName "F." and an empty middle name.
                string[] parts = normalized.Split(new char[] { ' ' });
                lastName = parts.Length > 0 ? parts[0] : "";
                firstName = parts.Length > 1 ? parts[1] : "";
                middleName = parts.Length > 2 ? string.Join(" ", parts.Skip(2)) : "";
            }
        }

        /// <summary>
        /// Stores the JSON together with the finished flag. Saving info with
        /// IsDepositActionsFinished true makes FindDepositProcedures skip this procedure
        /// afterwards.
        /// </summary>
        public void SaveDepositInfo(InfoAboutDeposit depositInfo, Guid manProcId, IDbTransaction transaction = null)
        {
            string sql = @"
UPDATE ManagerProcedure
SET info_about_deposit = @info_about_deposit,
is_deposit_actions_finished = @is_deposit_actions_finished
WHERE manproc_id = @manproc_id";
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql;
                    command.Transaction = transaction;

                    if (depositInfo != null)
                    {
                        GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@info_about_deposit", DbType.String, Newtonsoft.Json.JsonConvert.SerializeObject(depositInfo));
                    }
                    else
                    {
                        GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@info_about_deposit", DbType.String, DBNull.Value);
                    }
                    // A null depositInfo stores NULL JSON and sets the flag to false.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@is_deposit_actions_finished", DbType.Boolean, depositInfo != null && depositInfo.IsDepositActionsFinished);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manProcId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new GARTARO.Data.CS.DAOException("Произошла ошибка при сохранении данных о депозитах по процедуре.", ex);
            }
        }
    }
}
