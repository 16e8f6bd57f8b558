/*
 * Builds the list of reports for batch sending. One query joins creditor registry entries,
 * contacts, manager procedures, reports, debtors and procedure names, and each row becomes a
 * PacketReport. GetAllReports composes the SQL and binds the contact type, the bounds of the
 * quarter containing the current date and an optional manager id. It then hands each row to
 * ReadAsPacketReport, which maps columns by name and derives the debtor and creditor display
 * names, using GetShorterCreditorName for the creditor. Any failure in opening, querying or
 * mapping surfaces as an ApplicationException wrapping the cause.
 */
using GARTARO.DBHelpers;
using GARTARO.MassReport.Interfaces.PacketReports;
using OBVEVO.Common;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.PacketReport;
using OBVEVO.SharpUtils;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MassReport.Data
{
    public class PacketReportsDAO : IPacketReportsDAO
    {
        private readonly Guid CONTACT_TYPE_BANK = new Guid("00000006-0000-0000-0000-000000000000");

        /// <summary>
        /// Guid.Empty, the default, means no manager filter; any other value limits rows to that
        /// manager's procedures. Returns an empty list when nothing matches, never null.
        /// </summary>
        public IEnumerable<PacketReport> GetAllReports(Guid managerId = new Guid())
        {
            List<PacketReport> result = new List<PacketReport>();

            StringBuilder query = new StringBuilder();
            query.AppendLine("SELECT ");
            query.AppendLine("  R.report_id, MP.manproc_id, MP.manager_id, P.shortname AS p_shortname,");
            query.AppendLine("  D.last_name AS d_lastname, D.first_name AS d_firstname, D.middle_name AS d_middlename,");
            query.AppendLine("  R.period_start_date, R.period_end_date, R.status, R.file_name, R.attachments,");
            query.AppendLine("  CR.contact_id, C.lastname AS c_lastname, C.shortname AS c_shortname");
            // The joins are parenthesized one level per join, the nesting Access SQL requires when
            // a FROM clause has more than one join.
            query.AppendLine("FROM (((((");
            // Grouping by contact and procedure collapses repeated registry entries, so a report
            // appears once per distinct creditor of its procedure rather than once per registry
            // row; a report whose procedure has three such creditors yields three rows.
            query.AppendLine("  SELECT contact_id, manproc_id FROM CreditorRegistry ");
            query.AppendLine("  WHERE queue IN (1, 2, 3, 10, 41, 42, 43, 44, 50) ");
            query.AppendLine("  GROUP BY contact_id, manproc_id");
            query.AppendLine(") CR ");
            query.AppendLine("INNER JOIN Contact C ON C.contact_id = CR.contact_id) ");
            query.AppendLine("INNER JOIN ManagerProcedure MP ON MP.manproc_id = CR.manproc_id) ");
            query.AppendLine("INNER JOIN Report R ON R.manproc_id = MP.manproc_id) ");
            query.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            query.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
            query.AppendLine("WHERE C.type_id = @type AND MP.closed = FALSE ");
            // A report qualifies only if its whole period lies inside the current quarter; a
            // period starting before the quarter or ending after it is left out.
            query.AppendLine("AND (R.period_start_date >= @quarter_start And R.period_end_date <= @quarter_end) ");

            // The clause here and its parameter below are guarded by the same test, so the
            // placeholder and its value are added together or not at all.
            if (managerId != new Guid())
            {
                query.AppendLine(" AND MP.manager_id = @manager_id ");
            }

            query.AppendLine("ORDER BY D.last_name ");

            // The quarter comes from the local current time on each call, and both bounds are
            // passed as dates without their time part.
            Quarter quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);

            try
            {
                using (var conn = DbConnectionUtils.GetConnectionByConfig())
                {
                    conn.Open();

                    var command = conn.CreateCommand();
                    command.CommandText = query.ToString();

                    // Parameters are added in the order their placeholders appear in the SQL text,
                    // which keeps binding correct for providers that match parameters by position
                    // rather than by name.
                    DBCommandsHelper.AddParameterWithValue(command, "@type", DbType.Guid, CONTACT_TYPE_BANK);
                    DBCommandsHelper.AddParameterWithValue(command, "@quarter_start", DbType.DateTime, quarter.StartDate.Date);
                    DBCommandsHelper.AddParameterWithValue(command, "@quarter_end", DbType.DateTime, quarter.EndDate.Date);

                    if (managerId != new Guid())
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@manager_id", DbType.Guid, managerId);
                    }

                    // Reader and connection are disposed by the using blocks before the list is
                    // returned, including when mapping a row throws.
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PacketReport report = ReadAsPacketReport(reader);
                            result.Add(report);
                        }
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                // Wraps every failure, including a bad status value from the mapper, so callers
                // see one exception type with the original error as InnerException.
                throw new ApplicationException("Произошла ошибка при получении списка отчётов для пакетного отправления.", e);
            }
        }

        /// <summary>
        /// Maps one row by column name, so column order in the SELECT does not matter; NULL columns
        /// are skipped and leave the PacketReport default or the empty-string local in place.
        /// </summary>
        private PacketReport ReadAsPacketReport(IDataReader reader)
        {
            PacketReport result = new PacketReport();

            string firstName = string.Empty;
            string lastName = string.Empty;
            string middleName = string.Empty;
            string creditorLastName = string.Empty;
            string creditorShortName = string.Empty;

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                string fieldName = reader.GetName(i);
                switch(fieldName)
                {
                    case "report_id":
                        result.ReportId = reader.GetInt32(i);
                        break;
                    case "manproc_id":
                        result.ManProcId = reader.GetGuid(i);
                        break;
                    case "manager_id":
                        result.ManagerId = reader.GetGuid(i);
                        break;
                    case "p_shortname":
                        result.ProcedureShortName = reader.GetString(i);
                        break;
                    case "d_firstname":
                        firstName = reader.GetString(i);
                        break;
                    case "d_lastname":
                        lastName = reader.GetString(i);
                        break;
                    case "d_middlename":
                        middleName = reader.GetString(i);
                        break;
                    case "period_start_date":
                        result.PeriodStartDate = reader.GetDateTime(i);
                        break;
                    case "period_end_date":
                        result.PeriodEndDate = reader.GetDateTime(i);
                        break;
                    case "status":
                        string statusValue = reader.GetString(i);
                        // status is stored as text and parsed into ReportStatus; Enum.Parse
                        // accepts a member name or a numeric string and throws ArgumentException
                        // for anything else, which aborts the whole list.
                        result.Status = (ReportStatus)Enum.Parse(typeof(ReportStatus), statusValue);
                        break;
                    case "file_name":
                        result.FileName = reader.GetString(i);
                        break;
                    case "attachments":
                        result.AttachmentsJson = reader.GetString(i);
                        break;
                    case "contact_id":
                        result.CreditorId = reader.GetGuid(i);
                        break;
                    case "c_lastname":
                        creditorLastName = reader.GetString(i);
                        break;
                    case "c_shortname":
                        creditorShortName = reader.GetString(i);
                        break;
                }
            }

            // The names are built after the loop because each depends on several columns that may
            // arrive in any order.
            result.CreditorName = GetShorterCreditorName(creditorLastName, creditorShortName);
            result.DebtorName = StringUtils.ShortName(firstName, middleName, lastName);

            return result;
        }

        /// <summary>
        /// Returns the shorter of two names, ignoring an empty one. Example: fullname "Bank Alpha
        /// Joint Stock" (22 chars) and shortname "Bank Alpha" (10) give "Bank Alpha"; an empty
        /// shortname gives fullname, even when that is empty too.
        /// </summary>
        private string GetShorterCreditorName(string fullname, string shortname)
        {
            string result = string.Empty;

            if (string.IsNullOrEmpty(shortname))
            {
                result = fullname;
            }
            else
            {
                // The test is strictly less than, so equal lengths keep fullname.
                result = (string.IsNullOrEmpty(fullname) || shortname.Length < fullname.Length) ? shortname : fullname;
            }

            return result;
        }
    }
}
