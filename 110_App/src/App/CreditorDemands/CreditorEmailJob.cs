/*
 * Queues a background task that e-mails this quarter's reports to creditors, once the current date
 * is within a configured number of days of the quarter's end. RunCreditorEmail resolves the user's
 * manager id and selects candidate reports with a query assembled from StringTable fragments. It
 * then flags each report in memory, wraps the list in a mass action, and builds a background task
 * from it. Inside one transaction it marks every report row in the database and inserts the task.
 * Outcomes go to the caller's callbacks, and data-access failures arrive as DataAccessException
 * and are reported through the exception handler.
 */
using log4net;
using OBVEVO.DataExchange;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.MassReport;
using System;
using GARTARO.DBHelpers;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using App.Bridge;
using App.Browser;
using App.Data4;
using App.Quarters;
using App.Resources;
using DataSync;

namespace App.CreditorDemands
{
    /// <summary>
    /// Static job; holds no instance state, so each run opens, uses and disposes its own
    /// connection.
    /// </summary>
    internal class CreditorEmailJob
    {
        private static readonly ILog Log =
            LogManager.GetLogger(typeof(WordReportJob));

        /// <summary>
        /// Entry point for a scheduled run. A null days-before setting returns without calling any
        /// callback. Every early exit and the successful commit report through onNothingToProcess
        /// with different StringTable messages, and any exception ends in
        /// onExceptionOccuredHandler.
        /// </summary>
        public static void RunCreditorEmail(
            DataTransferSettings dataTransferSettings,
            Action onSuccessfullyComplete,
            Action<string> onNothingToProcess,
            Action<string> onExceptionOccuredHandler)
        {
            // Declared outside the try so the catch block can still reach a transaction begun deep
            // inside the using block.
            IDbTransaction transaction = null;

            try
            {
                var automaticSendingToCreditorsByEmailForDaysBefore = dataTransferSettings.BackgroundTasksSettings.AutomaticSendingReportsToCreditorsByEmailForDaysBefore;
                if (!automaticSendingToCreditorsByEmailForDaysBefore.HasValue)
                    return;

                // The window opens N days before the quarter's end: with the setting at 10 and a
                // quarter ending at day E, a run before E minus 10 days exits here, and a run at
                // or after it continues. A setting of 0 waits until the end instant itself, and a
                // negative value pushes the threshold past the end date.
                var quarter = QuarterCalculator.GetQuarterOf(DateTime.Now);
                if (DateTime.Now < quarter.EndDate.AddDays(
                    -automaticSendingToCreditorsByEmailForDaysBefore.Value))
                {
                    onNothingToProcess(StringTable.CachedString733());
                    return;
                }

                // Every query, update and insert in this run shares this one connection, so the
                // transaction begun later covers the writes on it.
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    var manager = RecordCommands.LoadByIdOnConnectionOnly(
                        dataTransferSettings.UserId,
                        connection);

                    // No row for the configured user means no manager to act for, so the run stops
                    // before any report is read.
                    if (manager.DataList.Count == 0)
                    {
                        onNothingToProcess(StringTable.CachedString734());
                        return;
                    }

                    var managerRow = manager.DataList.First();
                    // A NULL manager id becomes Guid.Empty, which makes the candidate query drop
                    // its manager filter and parameter.
                    var manId = managerRow.IsManagerIdNull()
                        ? default(Guid)
                        : managerRow.ManagerId;

                    // Candidates are read before the transaction begins, so this read does not
                    // take part in it.
                    var manProcIds = GetCandidateForAutomaticSendingToCreditorsViaEmail(
                        connection,
                        quarter.EndDate,
                        manId);

                    if (manProcIds.Count == 0)
                    {
                        onNothingToProcess(StringTable.CachedString735());
                        return;
                    }

                    // Sets the flag on the in-memory Report objects before they are handed to the
                    // mass action, so the objects in the task carry the same value that the
                    // database update writes below.
                    manProcIds.ForEach(report => report.Report.IsAddedInBackgroundTask = true);

                    var massReportAction = PrepareMassReportAction(
                        manProcIds.Select(report => report.Report).ToList());

                    // The task is only built here; it reaches the database later, inside the same
                    // transaction as the report updates.
                    var bgInfo = ReportTask.CreateTask(
                        managerRow.UserId,
                        TaskOperationType.SendingReportToCreditorsViaEmail,
                        ReportTask.BuildReportOperation(
                            massReportAction,
                            ReportStatus.CreditorSent));

                    // From here on, a failure in any update or in the task insert leaves the
                    // transaction uncommitted, so the flags and the task row are saved together or
                    // not at all.
                    transaction = connection.BeginTransaction();

                    // One UPDATE per report, each bound to the transaction; a report list of n
                    // entries costs n round trips.
                    foreach (var report in massReportAction.ReportList)
                    {
                        UpdateReportIsAddedToBackgroundTasksInDb(
                            connection,
                            report.ReportId,
                            transaction);
                    }

                    BackgroundTaskRepository.InsertBackgroundTaskWithConnection(
                        connection,
                        bgInfo,
                        transaction);

                    // Commit comes before the callback, so the caller is told only after both the
                    // flags and the task are stored.
                    transaction.Commit();
                    onNothingToProcess(StringTable.CachedString768());
                }
            }
            catch (Exception ex)
            {
                try
                {
                    transaction?.Rollback();
                }
                catch (Exception rollbackEx)
                {
                    // The connection is already disposed here, which ends the open transaction.
                    Log.Warn(rollbackEx.Message, rollbackEx);
                }
                // Only the StringTable message goes to the caller; the original exception is kept
                // in the log entry.
                var message = StringTable.CachedString769();
                onExceptionOccuredHandler(message);
                Log.Error(message, ex);
            }
        }

        /// <summary>
        /// Builds a mass action whose target status is CreditorSent over the reports given. The
        /// list is stored as passed, not copied.
        /// </summary>
        private static MassReportAction PrepareMassReportAction(
            List<Report> reports) =>
            new MassReportAction
            {
                ReportList = reports,
                IsMassAction = true,
                ReportAction = ReportStatus.CreditorSent
            };

        /// <summary>
        /// Reads every remaining row and collects one Guid column. Rows whose value is NULL are
        /// skipped, so the result can be shorter than the row count. GetOrdinal throws if the
        /// column is absent.
        /// </summary>
        public static List<Guid> ReadGuidList(IDataReader reader, string nameColumns)
        {
            var results = new List<Guid>();

            var fieldOrdinal = reader.GetOrdinal(nameColumns);
            while (reader.Read())
            {
                if (!reader.IsDBNull(fieldOrdinal))
                    results.Add(reader.GetGuid(fieldOrdinal));
            }

            return results;
        }

        /// <summary>
        /// Reads two Guid columns per row. Unlike ReadGuidList, it keeps rows with NULLs and puts
        /// Guid.Empty in the NULL slot, so a row of (NULL, x) yields (Guid.Empty, x) and the result
        /// has one entry per row.
        /// </summary>
        public static List<(Guid, Guid)> ReadGuidPairs(
            IDataReader reader,
            string nameFirst,
            string nameSecond)
        {
            var results = new List<(Guid, Guid)>();

            var fieldOrdinalFirst = reader.GetOrdinal(nameFirst);
            var fieldOrdinalSecond = reader.GetOrdinal(nameSecond);

            while (reader.Read())
            {
                var result = (Guid.Empty, Guid.Empty);

                if (!reader.IsDBNull(fieldOrdinalFirst))
                    result.Item1 = reader.GetGuid(fieldOrdinalFirst);

                if (!reader.IsDBNull(fieldOrdinalSecond))
                    result.Item2 = reader.GetGuid(fieldOrdinalSecond);

                results.Add(result);
            }

            return results;
        }

        /// <summary>
        /// Chooses between two formatting patterns for an id, depending on whether the configured
        /// connection type equals StringTable.SqlConnectionType(), because the providers need
        /// different literal syntax.
        /// </summary>
        private static string CreateArrayIdBrackets(Guid id) =>
            DbConnectionUtils.GetConnectionTypeByConfig() ==
            StringTable.SqlConnectionType()
                ? string.Format(StringTable.CachedString740(), id)
                : string.Format(StringTable.CachedString739(), id);

        /// <summary>
        /// Turns an enum value into query text through the CachedString770 pattern; no parameter is
        /// bound for it.
        /// </summary>
        private static string CreateParameterBrackets(Enum parameter) =>
            string.Format(StringTable.CachedString770(), parameter);

        /// <summary>
        /// Produces the field name, an opening fragment, the formatted ids joined by the
        /// LocalText487 separator, and a closing fragment. Each id is written into the SQL text
        /// rather than bound as a parameter.
        /// </summary>
        private static string BuildQueryInWhere(
            string query,
            params Guid[] ids) =>
            query +
            StringTable.CachedString741() +
            string.Join(
                StringTable.LocalText487(),
                ids.Select(
                    CreateArrayIdBrackets)) +
            StringTable.BracketClose();

        /// <summary>
        /// Builds the filter over the three ownership-type Guids Kp, Nfrm and Nrm. The only caller
        /// here passes CachedString742 as the field, so the default field name is not used in this
        /// file.
        /// </summary>
        private static string BuildStopIDList(string field = "procedure_id") =>
            BuildQueryInWhere(
                field,
                RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Kp),
                RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Nfrm),
                RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Nrm));

        /// <summary>
        /// Same shape as the Guid overload, but for ReportStatus values formatted with
        /// CreateParameterBrackets.
        /// </summary>
        private static string BuildQueryInWhere(
            string query,
            params ReportStatus[] values) =>
            query +
            StringTable.CachedString741() +
            string.Join(
                StringTable.LocalText487(),
                values.Select(
                    value => CreateParameterBrackets(value))) +
            StringTable.BracketClose();

        /// <summary>
        /// Limits candidates to reports whose status is Ready, Approved or Sent.
        /// </summary>
        private static string BuildQueryReportStatus(string field) =>
            BuildQueryInWhere(
                field,
                ReportStatus.Ready,
                ReportStatus.Approved,
                ReportStatus.Sent);

        /// <summary>
        /// Returns one ReportRecord per row of the candidate query for the given period end date
        /// and, unless managerId is Guid.Empty, for that manager only. Errors are logged and
        /// rethrown as DataAccessException.
        /// </summary>
        private static List<ReportRecord> GetCandidateForAutomaticSendingToCreditorsViaEmail(
            IDbConnection connection, DateTime periodEndDate, Guid managerId)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    // The manager fragment CachedString744 is appended exactly when the matching
                    // parameter is added below; both tests must stay in step, or the command would
                    // name a parameter it lacks or bind one it never uses.
                    command.CommandText = StringTable.CachedString771() +
                                          BuildStopIDList(StringTable.CachedString742()) +
                                          StringTable.CachedString772() +
                                          BuildQueryReportStatus(StringTable.CachedString773()) +
                                          StringTable.QueryEnd() +
                                          (managerId == default
                                              ? string.Empty
                                              : StringTable.CachedString744()) +
                                          StringTable.CachedString745();

                    // Binds the quarter's end date, so the selection is tied to the quarter
                    // computed by the caller.
                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString756(),
                        periodEndDate,
                        DbType.DateTime);

                    if (managerId != default)
                    {
                        DbAdapterHelper.AddParameter(
                            command,
                            StringTable.CachedString746(),
                            managerId,
                            DbType.Guid);
                    }

                    // The reader is disposed before the command and before control goes back to
                    // the caller, which later begins a transaction on the same connection.
                    using (var reader = command.ExecuteReader())
                    {
                        return ReportRecord.ReadRecords(reader);
                    }
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.CachedString749();
                Log.Error(message, ex);
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Runs the CachedString774 statement for one report id, enlisted in the transaction when
        /// one is given. Failures are logged and rethrown as DataAccessException, which aborts the
        /// caller's loop.
        /// </summary>
        private static void UpdateReportIsAddedToBackgroundTasksInDb(
            IDbConnection connection,
            int reportId,
            IDbTransaction transaction = null)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    // Joins the caller's transaction, so this update commits or rolls back
                    // together with the background task insert.
                    if (transaction != null)
                        command.Transaction = transaction;

                    command.CommandText = StringTable.CachedString774();

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString775(),
                        reportId,
                        DbType.Int32);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.CachedString767();
                Log.Error(message, ex);
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Row shape for the candidate query. The ids are kept beside the Report, and the manproc
        /// and manager ids are also copied into the Report itself.
        /// </summary>
        private class ReportRecord
        {
            public Guid ManProcId { get; set; }

            public Guid UserId { get; set; }

            public Guid SourceId { get; set; }

            public Guid ManagerId { get; set; }

            public Report Report { get; set; } = new Report();

            /// <summary>
            /// Reads all remaining rows; an empty result set gives an empty list.
            /// </summary>
            public static List<ReportRecord> ReadRecords(IDataReader reader)
            {
                var results = new List<ReportRecord>();

                while (reader.Read())
                    results.Add(ReadRecord(reader));

                return results;
            }

            /// <summary>
            /// Maps columns by name, not by position, so the query may return columns in any order.
            /// Columns whose names match no branch are ignored, and NULL columns are skipped, so
            /// their properties keep their defaults.
            /// </summary>
            public static ReportRecord ReadRecord(IDataReader reader)
            {
                var record = new ReportRecord();

                for (var i = 0; i < reader.FieldCount; i++)
                {
                    if (reader.IsDBNull(i))
                        continue;

                    var name = reader.GetName(i);

                    if (name == StringTable.ManProcIdColumn())
                    {
                        record.ManProcId = reader.GetGuid(i);
                        record.Report.ManProcId = record.ManProcId;
                    }
                    else if (name == StringTable.CachedString742())
                        record.UserId = reader.GetGuid(i);
                    else if (name == StringTable.SourceIdColumn())
                        record.SourceId = reader.GetGuid(i);
                    else if (name == StringTable.CachedString748())
                    {
                        record.ManagerId = reader.GetGuid(i);
                        record.Report.ManagerId = record.ManagerId;
                    }
                    else if (name == StringTable.ReportIdColumn())
                        record.Report.ReportId = reader.GetInt32(i);
                    else if (name == StringTable.PeriodStartDateColumn())
                        record.Report.PeriodStartDate = reader.GetDateTime(i);
                    else if (name == StringTable.PeriodEndDateColumn())
                        record.Report.PeriodEndDate = reader.GetDateTime(i);
                    else if (name == StringTable.StoredDateColumn())
                        record.Report.StoredDate = reader.GetDateTime(i);
                    else if (name == StringTable.ReadyDateColumn())
                        record.Report.ReadyDate = reader.GetDateTime(i);
                    else if (name == StringTable.ApproveDateColumn())
                        record.Report.ApproveDate = reader.GetDateTime(i);
                    else if (name == StringTable.SentDateColumn())
                        record.Report.SentDate = reader.GetDateTime(i);
                    else if (name == StringTable.FileNameColumn())
                        record.Report.FileName = reader.GetString(i);
                    else if (name == StringTable.AttachmentsColumn())
                        record.Report.AttachmentsJson = reader.GetString(i);
                    else if (name == StringTable.ReportDateColumn())
                        record.Report.ReportDate = reader.GetDateTime(i);
                    else if (name == StringTable.HasManagerSignColumn())
                        record.Report.HasManagerSign = reader.GetBoolean(i);
                    else if (name == StringTable.CreditorSentDateColumn())
                        record.Report.CreditorSentDate = reader.GetDateTime(i);
                    else if (name == StringTable.IsAddedInBackgroundTaskColumn())
                        record.Report.IsAddedInBackgroundTask = reader.GetBoolean(i);
                }

                // IsTooEarly is set only when a period end date was read; otherwise it keeps the
                // default from the Report constructor.
                if (record.Report.PeriodEndDate.HasValue)
                    record.Report.IsTooEarly = QuarterCalculator.IsWithinRecentDays(record.Report.PeriodEndDate.Value);

                return record;
            }
        }
    }
}
