/*
 * Reads and updates the data used when reports are sent to creditors: a procedure's manager
 * details, the model for creditor messages, the list of included creditors, the report status and
 * stored email addresses. Most readers come in two forms, an instance method that gets its own
 * connection and logs then rethrows failures, and a static overload that runs the same SQL on a
 * caller-supplied open connection. Rows are mapped by private static readers that match columns by
 * name, skip NULLs and derive display names and email choices. When the configured database is MS
 * Access, some members switch to the shared connection given to the constructor.
 */
using GARTARO.DBHelpers;
using GARTARO.MassReport.Interfaces.ReportSentCreditors;
using log4net;
using OBVEVO.Common;
using OBVEVO.Domain.MassReport.CreditorSent;
using OBVEVO.Domain.MassReport.PacketReport;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net.Mail;
using System.Text;

namespace GARTARO.MassReport.Data
{
    public class ReportSentCreditorsDAO : IReportSentCreditorsDAO
    {
        /// <summary>
        /// Compared with Contact.type_id when mapping a creditor; a match selects the personal-name
        /// format for CreditorName.
        /// </summary>
        private static Guid PHYSICAL_CONTACT_TYPE = new Guid("00000001-0000-0000-0000-000000000000");
        /// <summary>
        /// Used in place of a fresh connection when the configured database is MS Access; this
        /// class never opens or disposes it, so the caller owns its lifetime and it has to be open
        /// before those members run.
        /// </summary>
        private readonly IDbConnection _globalConnection;

        private ILog _log = LogManager.GetLogger(typeof(ReportSentCreditorsDAO));

        public ReportSentCreditorsDAO(IDbConnection globalConnection)
        {
            _globalConnection = globalConnection;
        }


        /// <summary>
        /// Looks up the manager of a procedure and picks a usable email for them; failures are
        /// logged with the procedure id and rethrown.
        /// </summary>
        public SentManagerShortInfo GetManagerInfo(Guid manProcId)
        {
            SentManagerShortInfo result = null;
            try
            {
                // The fresh connection decides the provider; when it turns out to be MS Access it
                // is disposed and the shared connection runs the query instead.
                var conn = DbConnectionUtils.GetAndOpenConnectionByConfig();

                if (DBCommandsHelper.IsMSAccess(conn))
                {
                    conn.Dispose();
                    conn = _globalConnection;
                }


                using (var command = conn.CreateCommand())
                {
                    command.CommandText = @"SELECT M.manager_id, M.firstname, M.lastname, M.middlename, M.email, MP.manager_email as procedure_email, M.inn FROM ManagerProcedure as MP
                                                LEFT JOIN Manager as M on M.manager_id = MP.manager_id
                                                WHERE MP.manproc_id = @manProcId";

                    DBCommandsHelper.AddParameterWithValue(command, "@manProcId", DbType.Guid, manProcId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // The last row read is returned; with no matching procedure the result
                        // stays null.
                        while (reader.Read())
                        {
                            result = ReadAsManagerInfoModel(reader);
                        }
                    }
                }

                // Only the connection this method created is disposed; the shared one stays open
                // for later calls.
                if (!DBCommandsHelper.IsMSAccess(conn))
                {
                    conn.Dispose();
                }

                return result;
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка при получении email по АУ с идентификатором {manProcId}", ex);
                // A bare throw rethrows the original exception with its stack trace after logging.
                throw;
            }
        }


        /// <summary>
        /// Static variant for callers holding an open connection; it neither opens nor disposes
        /// conn and returns null when the procedure is not found. The LEFT JOIN keeps the procedure
        /// row when no Manager matches, in which case id, names and own email stay at their
        /// defaults.
        /// </summary>
        public static SentManagerShortInfo GetManagerInfo(IDbConnection conn, Guid manProcId)
        {
            SentManagerShortInfo result = null;

            using (var command = conn.CreateCommand())
            {
                command.CommandText = @"SELECT M.manager_id, M.firstname, M.lastname, M.middlename, M.email, MP.manager_email as procedure_email, M.inn FROM ManagerProcedure as MP
                                            LEFT JOIN Manager as M on M.manager_id = MP.manager_id
                                            WHERE MP.manproc_id = @manProcId";

                DBCommandsHelper.AddParameterWithValue(command, "@manProcId", DbType.Guid, manProcId);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        result = ReadAsManagerInfoModel(reader);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Opens a connection from configuration, reads, and disposes it when the read returns or
        /// throws; this path has no MS Access switch.
        /// </summary>
        public static SentManagerShortInfo GetManagerModelInfo(Guid manProcId)
        {
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                return GetManagerInfo(conn, manProcId);
            }
        }

        /// <summary>
        /// Gathers debtor, verdict, manager contact and procedure name for the message sent to
        /// creditors; null when the procedure does not exist. Failures are logged and rethrown
        /// unchanged.
        /// </summary>
        public CreditorMessageModel GetMessageModel(Guid manProcId)
        {
            CreditorMessageModel result = null;

            try
            {
                using (var conn = DbConnectionUtils.GetConnectionByConfig())
                {
                    conn.Open();

                    using (var command = conn.CreateCommand())
                    {
                        // LEFT JOINs keep the procedure row even without a debtor, manager or
                        // procedure-list match; missing parts arrive as NULL and the mapper skips
                        // them.
                        command.CommandText = @"SELECT D.name as debtor_name, D.sex, MP.verdict_id, MP.manager_email as procedure_email, M.firstname, M.lastname, M.middlename, M.phone, M.celphone, M.email, PL.shortname as proc_name
                                            FROM ((ManagerProcedure as MP 
                                            LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id)
                                            LEFT JOIN Manager as M on M.manager_id = MP.manager_id)
                                            LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id
                                            WHERE MP.manproc_id = @manprocId";

                        DBCommandsHelper.AddParameterWithValue(command, "@manprocId", DbType.Guid, manProcId);

                        using (IDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                result = ReadAsCreditorMessageModel(reader);
                            }
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при получении модели сообщения для кредитора", ex);
                throw;
            }
        }

        /// <summary>
        /// Same query on a caller-owned open connection; conn is not disposed here.
        /// </summary>
        public static CreditorMessageModel GetMessageModel(IDbConnection conn, Guid manProcId)
        {
            CreditorMessageModel result = null;

            using (var command = conn.CreateCommand())
            {
                command.CommandText = @"SELECT D.name as debtor_name, D.sex, MP.verdict_id, MP.manager_email as procedure_email, M.firstname, M.lastname, M.middlename, M.phone, M.celphone, M.email, PL.shortname as proc_name
                                            FROM ((ManagerProcedure as MP 
                                            LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id)
                                            LEFT JOIN Manager as M on M.manager_id = MP.manager_id)
                                            LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id
                                            WHERE MP.manproc_id = @manprocId";

                DBCommandsHelper.AddParameterWithValue(command, "@manprocId", DbType.Guid, manProcId);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        result = ReadAsCreditorMessageModel(reader);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Opens its own connection from configuration and disposes it after the static overload
        /// returns.
        /// </summary>
        public static CreditorMessageModel GetMessageModelInfo(Guid manProcId)
        {
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                return GetMessageModel(conn, manProcId);
            }
        }

        /// <summary>
        /// Returns the distinct creditors of a procedure that have at least one included,
        /// non-excluded root claim in the listed queues, sorted by display name.
        /// </summary>
        public List<SentReportCreditor> GetCreditorsByProcedure(Guid manProcId)
        {
            List<SentReportCreditor> result = new List<SentReportCreditor>();
            try
            {
                using (var conn = DbConnectionUtils.GetConnectionByConfig())
                {
                    conn.Open();

                    using (var command = conn.CreateCommand())
                    {
                        // DISTINCT collapses the duplicates produced when a contact has several
                        // registry rows or claims. The conditions on CC in WHERE drop registry
                        // rows without a claim, so the first LEFT JOIN acts like an inner join;
                        // CC.claim_id = CC.root_id keeps only claims that are their own root.
                        command.CommandText = @"SELECT DISTINCT C.inn, C.contact_id, C.shortname as company_name, C.firstname, C.lastname, C.middlename, C.email, C.type_id
                                            FROM (CreditorRegistry as CR
                                            LEFT JOIN CreditorClaim as CC on CR.registry_id = CC.registry_id)
                                            LEFT JOIN Contact as C on C.contact_id = CR.contact_id
                                            WHERE CC.include and CR.queue in (1, 2, 3, 10, 41, 42, 43, 44, 50) 
                                            AND CR.manproc_id = @manprocId AND CC.exclude_reason IS NULL AND CC.claim_id = CC.root_id";

                        DBCommandsHelper.AddParameterWithValue(command, "@manprocId", DbType.Guid, manProcId);

                        using (IDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                SentReportCreditor creditor = ReadAsReportCreditor(reader);
                                result.Add(creditor);
                            }
                        }
                    }
                }

                // Sorting happens in memory because CreditorName is computed by the mapper, not
                // read from a column; OrderBy uses the current culture's string comparison.
                return result.OrderBy(s => s.CreditorName).ToList();
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при получении кредиторов по процедуре", ex);
                throw;
            }
        }

        /// <summary>
        /// Same query and ordering on a caller-owned open connection, without logging.
        /// </summary>
        public static List<SentReportCreditor> GetCreditorsByProcedure(IDbConnection conn, Guid manProcId)
        {
            List<SentReportCreditor> result = new List<SentReportCreditor>();
            using (var command = conn.CreateCommand())
            {
                command.CommandText = @"SELECT DISTINCT C.inn, C.contact_id, C.shortname as company_name, C.firstname, C.lastname, C.middlename, C.email, C.type_id
                                            FROM (CreditorRegistry as CR
                                            LEFT JOIN CreditorClaim as CC on CR.registry_id = CC.registry_id)
                                            LEFT JOIN Contact as C on C.contact_id = CR.contact_id
                                            WHERE CC.include and CR.queue in (1, 2, 3, 10, 41, 42, 43, 44, 50) 
                                            AND CR.manproc_id = @manprocId AND CC.exclude_reason IS NULL AND CC.claim_id = CC.root_id";

                DBCommandsHelper.AddParameterWithValue(command, "@manprocId", DbType.Guid, manProcId);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        SentReportCreditor creditor = ReadAsReportCreditor(reader);
                        result.Add(creditor);
                    }
                }
            }
            return result.OrderBy(s => s.CreditorName).ToList();
        }

        /// <summary>
        /// Sets status 5 on every report of the procedure whose period_end_date equals
        /// periodEndDate exactly; no match updates nothing and raises no error.
        /// </summary>
        public void SetReportSendedToCreditors(Guid manProcId, DateTime periodEndDate)
        {
            try
            {
                var conn = DbConnectionUtils.GetConnectionByConfig();

                string updateStatusQuery = "UPDATE Report SET status = @status WHERE manproc_id = @manprocId AND period_end_date = @periodEndDate";
                var sentToCreditorsStatus = 5;

                // For MS Access the update runs on the shared connection, which is neither opened
                // nor disposed here; otherwise the configured connection is opened and disposed by
                // the using block.
                if (DBCommandsHelper.IsMSAccess(conn))
                {
                    conn = _globalConnection;

                    using (var command = conn.CreateCommand())
                    {
                        command.CommandText = updateStatusQuery;
                        // Parameters follow placeholder order: status, procedure, date.
                        DBCommandsHelper.AddParameterWithValue(command, "@status", DbType.Int32, sentToCreditorsStatus);
                        DBCommandsHelper.AddParameterWithValue(command, "@manprocId", DbType.Guid, manProcId);
                        DBCommandsHelper.AddParameterWithValue(command, "@periodEndDate", DbType.DateTime, periodEndDate);
                        command.ExecuteNonQuery();
                    }
                }
                else
                {
                    using (conn)
                    {

                        conn.Open();

                        using (var command = conn.CreateCommand())
                        {
                            command.CommandText = updateStatusQuery;
                            DBCommandsHelper.AddParameterWithValue(command, "@status", DbType.Int32, sentToCreditorsStatus);
                            DBCommandsHelper.AddParameterWithValue(command, "@manprocId", DbType.Guid, manProcId);
                            DBCommandsHelper.AddParameterWithValue(command, "@periodEndDate", DbType.DateTime, periodEndDate);
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при обновлении статуса отчета", ex);
                throw;
            }
        }

        /// <summary>
        /// Overwrites the contact's email with the given value without validating it; an unknown
        /// creditorId changes no rows.
        /// </summary>
        public void UpdateCreditorEmail(Guid creditorId, string email)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetConnectionByConfig())
                {
                    conn.Open();

                    using (var command = conn.CreateCommand())
                    {
                        command.CommandText = @"UPDATE Contact SET email = @email WHERE contact_id = @contactId";

                        DBCommandsHelper.AddParameterWithValue(command, "@email", DbType.String, email);
                        DBCommandsHelper.AddParameterWithValue(command, "@contactId", DbType.Guid, creditorId);

                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка при обоновлении почты кредитора по идентификатору {creditorId}", ex);

                throw;
            }
        }

        /// <summary>
        /// Same as UpdateCreditorEmail for the Manager table; the procedure-level manager_email,
        /// which the readers prefer, is left as it is.
        /// </summary>
        public void UpdateManagerEmail(Guid managerId, string email)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetConnectionByConfig())
                {
                    conn.Open();

                    using (var command = conn.CreateCommand())
                    {
                        command.CommandText = @"UPDATE Manager SET email = @email WHERE manager_id = @managerId";

                        DBCommandsHelper.AddParameterWithValue(command, "@email", DbType.String, email);
                        DBCommandsHelper.AddParameterWithValue(command, "@managerId", DbType.Guid, managerId);

                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка при обоновлении почты АУ по идентификатору {managerId}", ex);

                throw;
            }
        }

        /// <summary>
        /// Maps one message row; NULL columns are skipped, so their locals stay empty and drive the
        /// fallbacks after the loop.
        /// </summary>
        private static CreditorMessageModel ReadAsCreditorMessageModel(IDataReader reader)
        {
            CreditorMessageModel result = new CreditorMessageModel();

            string firstName = string.Empty;
            string lastName = string.Empty;
            string middleName = string.Empty;
            string phone = string.Empty;
            string celphone = string.Empty;
            string managerEmail = string.Empty;
            string default_manager_email = string.Empty;

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                string fieldName = reader.GetName(i);
                switch (fieldName)
                {
                    case "proc_name":
                        result.ProcedureShortName = reader.GetString(i);
                        break;
                    case "debtor_name":
                        result.FullDebtorName = reader.GetString(i);
                        break;
                    case "verdict_id":
                        result.VerdictNumber = reader.GetString(i);
                        break;
                    case "sex":
                        // The stored flag is inverted: true gives IsDebtorWomen false and false
                        // gives true; a NULL sex leaves the property at its default.
                        result.IsDebtorWomen = !reader.GetBoolean(i);
                        break;
                    case "phone":
                        phone = reader.GetString(i);
                        break;
                    case "email":
                        default_manager_email = reader.GetString(i);
                        break;
                    case "celphone":
                        celphone = reader.GetString(i);
                        break;
                    case "firstname":
                        firstName = reader.GetString(i);
                        break;
                    case "lastname":
                        lastName = reader.GetString(i);
                        break;
                    case "middlename":
                        middleName = reader.GetString(i);
                        break;
                    case "procedure_email":
                        managerEmail = reader.GetString(i);
                        break;
                }
            }

            // The email set on the procedure wins, and a blank or NULL one falls back to the
            // manager's own email, which is not validated here. The mobile number likewise wins
            // over phone: celphone empty and phone "123" give "123".
            result.ManagerEmail = (string.IsNullOrWhiteSpace(managerEmail) ? default_manager_email : managerEmail);
            result.ManagerPhoneNumber = (string.IsNullOrWhiteSpace(celphone) ? phone : celphone);
            result.FullManagerName = StringUtils.FullName(firstName, middleName, lastName);

            return result;
        }

        /// <summary>
        /// Maps one creditor row and derives CreditorName and IsValidEmail from it.
        /// </summary>
        private static SentReportCreditor ReadAsReportCreditor(IDataReader reader)
        {
            SentReportCreditor result = new SentReportCreditor();

            // Guid.Empty never equals the physical type, so a NULL type_id falls to the
            // company-name branch.
            Guid contactType = Guid.Empty;

            string firstName = string.Empty;
            string lastName = string.Empty;
            string middleName = string.Empty;
            string companyName = string.Empty;

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                string fieldName = reader.GetName(i);
                switch (fieldName)
                {
                    case "company_name":
                        companyName = reader.GetString(i);
                        break;
                    case "firstname":
                        firstName = reader.GetString(i);
                        break;
                    case "lastname":
                        lastName = reader.GetString(i);
                        break;
                    case "middlename":
                        middleName = reader.GetString(i);
                        break;
                    case "email":
                        result.Email = reader.GetString(i);
                        break;
                    case "contact_id":
                        result.CreditorId = reader.GetGuid(i);
                        break;
                    case "type_id":
                        contactType = reader.GetGuid(i);
                        break;
                }
            }

            // Physical persons get a full personal name; other contacts use the company short
            // name, or the last name when that is blank. Example: a non-physical type with
            // company_name NULL and lastname "X" gives "X".
            if (contactType == PHYSICAL_CONTACT_TYPE)
            {
                result.CreditorName = StringUtils.FullName(firstName, middleName, lastName);
            }
            else
            {
                result.CreditorName = (string.IsNullOrWhiteSpace(companyName) ? lastName : companyName);
            }

            // If the email column was NULL, Email keeps its default, and a null or blank value is
            // reported as invalid.
            result.IsValidEmail = IsValidEmail(result.Email);

            return result;
        }

        /// <summary>
        /// Maps one manager row into id, INN, full name and a chosen email.
        /// </summary>
        private static SentManagerShortInfo ReadAsManagerInfoModel(IDataReader reader)
        {
            SentManagerShortInfo result = new SentManagerShortInfo();

            string firstName = string.Empty;
            string lastName = string.Empty;
            string middleName = string.Empty;
            string email = string.Empty;
            string procedureEmail = string.Empty;

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                string fieldName = reader.GetName(i);
                switch (fieldName)
                {
                    case "manager_id":
                        result.Id = reader.GetGuid(i);
                        break;
                    case "firstname":
                        firstName = reader.GetString(i);
                        break;
                    case "lastname":
                        lastName = reader.GetString(i);
                        break;
                    case "middlename":
                        middleName = reader.GetString(i);
                        break;
                    case "email":
                        email = reader.GetString(i);
                        break;
                    case "procedure_email":
                        procedureEmail = reader.GetString(i);
                        break;
                    case "inn":
                        result.INN = reader.GetString(i);
                        break;

                }
            }

            result.Email = IsValidEmail(procedureEmail) ? procedureEmail : (IsValidEmail(email) ? email : null);
            result.FullName = StringUtils.FullName(firstName, middleName, lastName);

            return result;
        }

        private static bool IsValidEmail(string email)
        {
            if (string.IsNullOrWhiteSpace(email))
            {
                return false;
            }

            try
            {
                var addr = new MailAddress(email);
                return email.Contains(".") && addr.Address == email;
            }
            catch (FormatException)
            {
                return false;
            }
        }
    }
}
