/*
 * Creates placeholder reports for the current quarter and queues a background task that builds
 * them, once the date is within a configured number of days of the quarter's end. RunSaveInWord
 * resolves the user's manager id and reads (manproc id, manager id) pairs from a query assembled
 * from StringTable fragments. It drops the manprocs that already have a report for the quarter and
 * turns the rest into BackgroundProcessing reports spanning the quarter. It then inserts each
 * report row and the task in one transaction. Outcomes go to the caller's callbacks, and
 * data-access failures surface as DataAccessException caught by the entry method.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using log4net;
using OBVEVO.DataExchange;
using OBVEVO.Domain.MassReport;
using GARTARO.DBHelpers;
using App.Bridge;
using App.Browser;
using App.Data4;
using App.Quarters;
using App.Resources;
using DataSync;

namespace App.CreditorDemands
{
    /// <summary>
    /// Static job with no instance state; each run works on its own connection.
    /// </summary>
    internal class WordReportJob
    {
        /// <summary>
        /// The fourteen @-placeholders in this statement have to match the fourteen parameter names
        /// SaveTempReportInDb takes from StringTable.
        /// </summary>
        private const string QueryReportInsert =
            "\r\nINSERT INTO \r\nReport (\r\nmanproc_id, user_id, period_start_date, period_end_date, status, \r\nstored_date, ready_date, approve_date, sent_date, creditor_sent_date, \r\nfile_name, has_manager_sign, attachments, report_date\r\n) VALUES (\r\n@manproc_id, @user_id, @period_start_date, @period_end_date, @status, \r\n@stored_date, @ready_date, @approve_date, @sent_date, @creditor_sent_date, \r\n@file_name, @has_manager_sign, @attachments, @report_date\r\n)";

        private static readonly ILog Log = LogManager.GetLogger(typeof(WordReportJob));

        /// <summary>
        /// Scheduled entry point, with the same callback contract as the creditor e-mail job. A
        /// null days-before setting returns silently, each empty stage calls onNothingToProcess
        /// with its own message, and exceptions go to onExceptionOccuredHandler.
        /// </summary>
        public static void RunSaveInWord(
            DataTransferSettings dataTransferSettings,
            Action onSuccessfullyComplete,
            Action<string> onNothingToProcess,
            Action<string> onExceptionOccuredHandler)
        {
            // Declared outside the try so the catch can still roll back a transaction begun inside
            // the using block.
            IDbTransaction transaction = null;

            try
            {
                var saveReportInWordForDaysBefore = dataTransferSettings.BackgroundTasksSettings.SaveReportInWordForDaysBefore;
                if (!saveReportInWordForDaysBefore.HasValue)
                    return;

                // With SaveReportInWordForDaysBefore at 5 and a quarter ending at day E, runs
                // before E minus 5 days exit here, and later runs continue.
                var quarter = QuarterCalculator.GetQuarterOf(DateTime.Now);
                if (DateTime.Now < quarter.EndDate.AddDays(
                        -saveReportInWordForDaysBefore.Value))
                {
                    onNothingToProcess(StringTable.CachedString733());
                    return;
                }

                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    var manager = RecordCommands.LoadByIdOnConnectionOnly(
                        dataTransferSettings.UserId,
                        connection);

                    if (manager.DataList.Count == 0)
                    {
                        onNothingToProcess(StringTable.CachedString734());
                        return;
                    }

                    var managerRow = manager.DataList.First();
                    // A NULL manager id becomes Guid.Empty, which drops the manager filter from
                    // the candidate query.
                    var manId = managerRow.IsManagerIdNull()
                        ? default(Guid)
                        : managerRow.ManagerId;

                    var manProcIds = GetCandidateForMassReportInWordCreation(
                        connection,
                        manId);

                    // This empty check is for the raw query result; the check after de-duplication
                    // uses a different message.
                    if (manProcIds.Count == 0)
                    {
                        onNothingToProcess(StringTable.CachedString735());
                        return;
                    }

                    // A HashSet keeps each membership test constant-time while RemoveAll walks the
                    // candidates; repeated ids in the query result collapse here.
                    var existingManProcIds = new HashSet<Guid>(
                        GetReportsExistedForQuarter(connection, quarter.EndDate));
                    // Removes candidates by their first element, the manproc id, so a manproc that
                    // already has a report for the quarter is not queued again.
                    if (existingManProcIds.Count > 0)
                        manProcIds.RemoveAll(manProc => existingManProcIds.Contains(manProc.Item1));

                    if (manProcIds.Count == 0)
                    {
                        onNothingToProcess(StringTable.CachedString736());
                        return;
                    }

                    // Each remaining pair becomes a new Report spanning the whole quarter, so the
                    // quarter computed above fixes both period dates.
                    var massReportAction = PrepareMassReportAction(
                        manProcIds,
                        quarter);

                    var bgInfo = ReportTask.CreateReportTask(
                        managerRow.UserId,
                        ReportTask.BuildReportOperation(
                            massReportAction,
                            ReportStatus.CreditorSent));

                    // The transaction begins only after all reads, so it covers only the report
                    // inserts and the task insert.
                    transaction = connection.BeginTransaction();

                    // One INSERT per report; if any insert throws, the loop stops and the catch
                    // rolls back the rows already written.
                    foreach (var report in massReportAction.ReportList)
                    {
                        SaveTempReportInDb(
                            connection,
                            report,
                            managerRow.UserId,
                            transaction);
                    }

                    BackgroundTaskRepository.InsertBackgroundTaskWithConnection(
                        connection,
                        bgInfo,
                        transaction);

                    // Commit comes before the callback, so the caller is told only after the rows
                    // and the task are stored.
                    transaction.Commit();
                    onNothingToProcess(StringTable.CachedString737());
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
                var message = StringTable.CachedString738();
                onExceptionOccuredHandler(message);
                Log.Error(message, ex);
            }
        }

        /// <summary>
        /// Wraps one new Report per pair, in input order, in a mass action whose ReportAction is
        /// None.
        /// </summary>
        private static MassReportAction PrepareMassReportAction(
            List<(Guid, Guid)> manProc,
            Quarter quarter)
        {
            var reportList = new List<Report>();

            // The tuple is deconstructed positionally: the first element is used as the manproc id
            // and the second as the manager id, matching the column order passed to ReadGuidPairs.
            foreach ((Guid manProcId, Guid managerId) in manProc)
            {
                var report = CreateReport(manProcId, managerId, quarter);
                reportList.Add(report);
            }

            var massReportAction = new MassReportAction
            {
                ReportList = reportList,
                IsMassAction = true,
                ReportAction = ReportStatus.None
            };

            return massReportAction;
        }

        /// <summary>
        /// Only ids, quarter dates and BackgroundProcessing status are set; every other field keeps
        /// its default and is filled in by SaveTempReportInDb's fallbacks.
        /// </summary>
        private static Report CreateReport(
            Guid manProcId,
            Guid managerId,
            Quarter quarter) =>
            new Report
            {
                ManProcId = manProcId,
                ManagerId = managerId,
                PeriodStartDate = quarter.StartDate,
                PeriodEndDate = quarter.EndDate,
                Status = ReportStatus.BackgroundProcessing,
            };

        /// <summary>
        /// Collects one Guid column from every remaining row, skipping NULLs, so duplicates are
        /// kept but NULL rows leave no entry.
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
        /// Yields one tuple per row and substitutes Guid.Empty for a NULL column, so a row with a
        /// NULL manager id comes back as (manproc id, Guid.Empty).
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
        /// The literal pattern for each id depends on whether the configured connection type equals
        /// StringTable.SqlConnectionType().
        /// </summary>
        private static string CreateArrayIdBrackets(Guid id) =>
            DbConnectionUtils.GetConnectionTypeByConfig() ==
            StringTable.SqlConnectionType()
                ? string.Format(StringTable.CachedString740(), id)
                : string.Format(StringTable.CachedString739(), id);

        /// <summary>
        /// Writes the ids into the SQL text, joined by LocalText487 and enclosed by the opening and
        /// closing fragments; nothing is bound as a parameter.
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
        /// Filter over the Kp, Nfrm and Nrm ownership Guids on the CachedString742 field.
        /// </summary>
        private static string BuildStopIDList() =>
            BuildQueryInWhere(
                StringTable.CachedString742(),
                RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Kp),
                RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Nfrm),
                RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Nrm));

        /// <summary>
        /// Returns (CachedString747, CachedString748) column pairs from the candidate query,
        /// filtered to the manager unless managerId is Guid.Empty. Errors are logged and rethrown
        /// as DataAccessException.
        /// </summary>
        private static List<(Guid, Guid)> GetCandidateForMassReportInWordCreation(
            IDbConnection connection, Guid managerId)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    // The manager fragment is appended under the same condition that adds the
                    // parameter below; change both together.
                    command.CommandText = StringTable.CachedString743() +
                                          BuildStopIDList() +
                                          StringTable.QueryEnd() +
                                          (managerId == default
                                              ? string.Empty
                                              : StringTable.CachedString744()) +
                                          StringTable.CachedString745();

                    if (managerId != default)
                    {
                        DbAdapterHelper.AddParameter(
                            command,
                            StringTable.CachedString746(),
                            managerId,
                            DbType.Guid);
                    }

                    using (var reader = command.ExecuteReader())
                    {
                        return ReadGuidPairs(
                            reader,
                            StringTable.CachedString747(),
                            StringTable.CachedString748());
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
        /// Returns the CachedString747 column for reports matched against the date passed in, which
        /// the caller supplies as the quarter's end date. The list is fully read before the reader
        /// closes.
        /// </summary>
        private static IEnumerable<Guid> GetReportsExistedForQuarter(
            IDbConnection connection,
            DateTime startDate)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.CachedString750();

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString751(),
                        startDate,
                        DbType.DateTime);

                    using (var reader = command.ExecuteReader())
                    {
                        return ReadGuidList(reader, StringTable.CachedString747());
                    }
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.CachedString752();
                Log.Error(message, ex);
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Inserts one report row with QueryReportInsert, enlisted in the transaction when one is
        /// given. The user_id slot receives the managerId argument, which the caller sets to the
        /// manager row's UserId. Failures are logged and rethrown as DataAccessException.
        /// </summary>
        private static void SaveTempReportInDb(
            IDbConnection connection,
            Report report,
            Guid managerId,
            IDbTransaction transaction = null)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    // Joins the caller's transaction so this insert commits or rolls back with the
                    // task insert.
                    if (transaction != null)
                        command.Transaction = transaction;

                    command.CommandText = QueryReportInsert;
                    // Status is stored as its integer enum value, so reordering or renumbering
                    // ReportStatus changes what the stored rows mean.
                    var reportStatusInInt = (int) report.Status;

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.LocalText649(),
                        report.ManProcId,
                        DbType.Guid);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString754(),
                        managerId,
                        DbType.Guid);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString755(),
                        report.PeriodStartDate,
                        DbType.DateTime);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString756(),
                        report.PeriodEndDate,
                        DbType.DateTime);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString757(),
                        reportStatusInInt,
                        DbType.Int32);

                    // A missing stored date falls back to the time of insertion.
                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString758(),
                        report.StoredDate.HasValue ? report.StoredDate : DateTime.Now,
                        DbType.DateTime);

                    // Missing optional dates are written as DBNull, so the columns are NULL rather
                    // than a default DateTime.
                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString759(),
                        report.ReadyDate.HasValue ? (object) report.ReadyDate : DBNull.Value,
                        DbType.DateTime);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString760(),
                        report.ApproveDate.HasValue ? (object) report.ApproveDate : DBNull.Value,
                        DbType.DateTime);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString761(),
                        report.SentDate.HasValue ? (object) report.SentDate : DBNull.Value,
                        DbType.DateTime);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString762(),
                        report.CreditorSentDate.HasValue ? (object) report.CreditorSentDate : DBNull.Value,
                        DbType.DateTime);

                    // A null file name is written as an empty string rather than NULL; attachments
                    // below are handled the same way.
                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString763(),
                        report.FileName ?? string.Empty,
                        DbType.String);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString764(),
                        report.HasManagerSign,
                        DbType.Boolean);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString765(),
                        report.AttachmentsJson ?? string.Empty,
                        DbType.String);

                    DbAdapterHelper.AddParameter(
                        command,
                        StringTable.CachedString766(),
                        report.ReportDate.HasValue ? (object) report.ReportDate : DBNull.Value,
                        DbType.DateTime);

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
    }
}
