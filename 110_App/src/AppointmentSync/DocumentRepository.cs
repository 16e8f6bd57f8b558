/*
 * Reads and writes incoming-mail document rows through RussianPostTableAdapter, and issues
 * document numbers. Nearly every method builds a fresh adapter on DbConnectionManager.Connection
 * or on a given connection. It points the data adapter at one prepared command, binds values with
 * DbAdapterHelper, then fills a new IncomingMailDataSet or executes the command directly. Write
 * methods that accept a transaction open their own ReadCommitted transaction only when none is
 * passed, and then commit or roll back only that one. Numbering runs GetDocumentNumber, then
 * FormatDocumentNumber, then the two max-number readers, ExtractNumbers and the regex builders,
 * with GetNextDocumentNumber as the plain sequential path. Most failures are recorded with
 * ProjectData.SetProjectError and rethrown as DataAccessException carrying a StringTable message.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using App.Schema;
using CreditorRegistry;
using DataAccess;
using DataSync;
using OBVEVO.Domain.FA.PhysBanruptcyDoc;

namespace AppointmentSync
{
    /// <summary>
    /// Exposed to COM. Every member that does work is static, so an instance made through the
    /// public parameterless constructor carries no state of its own.
    /// </summary>
    [ComVisible(true)]
    public class DocumentRepository
    {
        private const string GlobalNumberMark = "%ng%";

        private const string YearlyNumberMark = "%ny%";

        private const string FullYearMark = "%Y%";

        private const string ShortYearMark = "%y%";

        /// <summary>
        /// Named logger taken from StringTable.DocumentLogName and shared with subclasses because
        /// it is protected; within this class only GetAllDocuments writes to it.
        /// </summary>
        protected static log4net.ILog debugLog = LogManager.GetLogger(StringTable.DocumentLogName());

        /// <summary>
        /// Logger used by GetDocumentsById to emit its warning on each call.
        /// </summary>
        private static log4net.ILog warnLog = LogFactory.GetLogger();

        public DocumentRepository()
        {
        }

        /// <summary>
        /// Inserts the Added rows of the dataset's IncomingMailTable and returns the Id of the
        /// first inserted row. When transaction is null, this method owns the transaction it opens
        /// and commits or rolls it back itself. A transaction passed in is neither committed nor
        /// rolled back here, so the caller must finish it.
        /// </summary>
        public static System.Guid InsertDocument(IncomingMailDataSet dataSet, IDbTransaction transaction = null)
        {
            // The adapter is created before the try block, so a failure in its constructor escapes
            // unwrapped and no rollback is attempted.
            RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                // Enlists the insert command in the transaction chosen above, so that the inserted
                // rows are undone by that transaction's rollback.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                // GetChanges returns a copy holding only the Added rows, so the rows in dataSet
                // keep their Added state after the insert. With no Added rows it returns null, and
                // the row access below then fails inside the try block and surfaces as
                // DataAccessException.
                DataTable added = dataSet.IncomingMailTable.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(adapter.DataAdapter, added);
                // Only the first row's Id is returned, even when several rows were added. That Id
                // is assigned on the client, for example by NewDocumentRow, and travels with the
                // copied row.
                IncomingMailDataSet.IncomingMailRow row = (IncomingMailDataSet.IncomingMailRow)added.Rows[0];
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
                return row.Id;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                if (transaction == null)
                {
                    // The null-conditional guards the case where no transaction was ever assigned.
                    // A caller-supplied transaction is left for the caller to roll back.
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.InsertDocumentError(), error);
            }
        }

        /// <summary>
        /// Creates a detached row with a fresh Guid as its Id. The caller must still fill it and
        /// add it to IncomingMailTable so that InsertDocument finds it as an Added change.
        /// </summary>
        public static IncomingMailDataSet.IncomingMailRow NewDocumentRow(IncomingMailDataSet dataSet)
        {
            IncomingMailDataSet.IncomingMailRow row = dataSet.IncomingMailTable.NewIncomingMailRow();
            row.Id = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Returns one text per result row of the labels query for documentId. Each text is the
        /// label column joined by a StringTable separator to the asset-kind name that RecordHelper
        /// resolves from the row's asset id. No rows give an empty list, and the command and reader
        /// are disposed on every path.
        /// </summary>
        public static System.Collections.Generic.IEnumerable<string> GetDocumentLabels(System.Guid documentId)
        {
            string query = StringTable.DocumentLabelsQuery();
            try
            {
                using (IDbCommand command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = query;
                    DbAdapterHelper.AddValueParameter(command, StringTable.LabelsOwnerParameter(), documentId);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        List<string> labels = new List<string>();
                        while (reader.Read())
                        {
                            // A DBNull asset id becomes Guid.Empty (default(Guid)) before it is
                            // passed to RecordHelper.FindAssetType.
                            Guid assetId = Information.IsDBNull(reader[StringTable.CachedString742()]) ? default(Guid) : (Guid)reader[StringTable.CachedString742()];
                            string kindName = RecordHelper.GetAssetKindName(RecordHelper.FindAssetType(assetId, null));
                            object label = RuntimeHelpers.GetObjectValue(reader[StringTable.LabelTextColumn()]);
                            // The late-bound AddObject calls concatenate label, separator and kind
                            // name in that order. For example, a label "L", separator "S" and kind
                            // "K" give "LSK".
                            labels.Add(Conversions.ToString(Operators.AddObject(Operators.AddObject(label, StringTable.LocalText487()), kindName)));
                        }
                        return labels;
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentLabelsError(), error);
            }
        }

        /// <summary>
        /// Fills a new dataset from the adapter's SecondaryCommand with no parameters bound, after
        /// writing a debug message.
        /// </summary>
        public static IncomingMailDataSet GetAllDocuments()
        {
            debugLog.DebugFormat(StringTable.LoadAllDocumentsMessage());
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.LoadAllDocumentsError(), error);
            }
        }

        /// <summary>
        /// Loads rows through the adapter's SelectCommand bound to the id parameter. Every call
        /// first writes a warning carrying this class's name.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsById(Guid documentId)
        {
            warnLog.WarnFormat(StringTable.ObsoleteMethodWarning(), typeof(DocumentRepository).Name);
            try
            {
                var adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(documentId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsByIdError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectByRegionCommand with three bound values: documentId, the status
        /// flag and ownerId, each passed without RecordHelper.ToDbValue.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsByFlagAndOwner(Guid documentId, bool status, Guid ownerId)
        {
            try
            {
                var adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectByRegionCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StatusParameter(), status);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), ownerId);
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsByFlagError(), error);
            }
        }

        /// <summary>
        /// Same shape of query on selectByIdAltCommand, but it can run on a caller-chosen
        /// connection. A null connection falls back to the shared DbConnectionManager.Connection.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsWithConnection(Guid documentId, IDbConnection connection = null)
        {
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }
                // Passing the local variable by ref means that any replacement made by the adapter
                // constructor affects only this method's copy, not the caller's argument or the
                // shared connection.
                RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectByIdAltCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsWithConnectionError(), error);
            }
        }

        /// <summary>
        /// Loads rows from byIdCommand bound to documentId. When filter is not empty, the filter
        /// text is appended to the command text and the caller's parameters are added to the
        /// command.
        /// </summary>
        public static IncomingMailDataSet SearchDocuments(Guid documentId, string filter, ArrayList parameters)
        {
            RussianPostTableAdapter adapter = null;
            IncomingMailDataSet result;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.byIdCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                // Operators.CompareString treats a null string as empty, so a null filter also
                // skips this block, and parameters may then be null without harm.
                if (Operators.CompareString(filter, string.Empty, false) != 0)
                {
                    // Each item must be an IDbDataParameter, or the foreach cast fails. A null
                    // list with a non-empty filter fails here, and both failures are wrapped
                    // below.
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        adapter.DataAdapter.SelectCommand.Parameters.Add(parameter);
                    }
                    // The placeholder swap is applied to the filter before it is appended, so the
                    // filter must be written against the StringTable placeholder rather than the
                    // final token.
                    filter = filter.Replace(StringTable.FilterPlaceholder(), StringTable.FilterReplacement());
                    IDbCommand command = adapter.DataAdapter.SelectCommand;
                    command.CommandText = command.CommandText + filter;
                }
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.SearchDocumentsError(), error);
            }
        }

        /// <summary>
        /// Copies the subject, and the creation date when present, of each mail-out record loaded
        /// for documentId into the Note of the matching document row, matched by the record's
        /// ContactId. Records with no matching row are skipped. The rows are changed in place,
        /// which marks them Modified for SaveModifiedDocuments, and calling this twice appends the
        /// same notes twice.
        /// </summary>
        public static void ApplyDocumentNotes(Guid documentId, ref IncomingMailDataSet documents)
        {
            try
            {
                MailOutDataSet mails = RecordRepository3.LoadByGuidUsing(documentId, DbConnectionManager.Connection);
                foreach (var mail in mails.MailOutTable)
                {
                    // FindById looks up by the table's key, so this returns null when the document
                    // is not in the dataset passed in.
                    IncomingMailDataSet.IncomingMailRow row = documents.IncomingMailTable.FindById(mail.ContactId);
                    if (row != null)
                    {
                        string note = StringTable.NoteLabelPrefix() + mail.Subject;
                        if (!mail.IsCreatedOnNull())
                        {
                            // ToShortDateString formats with the current thread culture, so the
                            // text differs between machines set to different cultures.
                            note = note + StringTable.NoteDateSeparator() + mail.CreatedOn.ToShortDateString();
                        }
                        // An empty or null Note is replaced outright. An existing Note gets the
                        // new text appended after NoteSeparator, so notes build up in record
                        // order.
                        if (row.IsNoteNull() || string.IsNullOrEmpty(row.Note))
                        {
                            row.Note = note;
                        }
                        else
                        {
                            var target = row;
                            target.Note = target.Note + StringTable.NoteSeparator() + note;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.ApplyNotesError(), error);
            }
        }

        /// <summary>
        /// Loads rows from byManProcCommand for documentId. The connection defaults to the shared
        /// one when none is given, and that default is chosen before the try block.
        /// </summary>
        public static IncomingMailDataSet GetPendingDocuments(Guid documentId, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.byManProcCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.PendingDocumentsError(), error);
            }
        }

        /// <summary>
        /// Reads request items straight from selectComplexCommand with a data reader instead of
        /// filling a dataset. Columns are read by position: 1 gives Title, 2 gives an optional
        /// Int16 RequestType and 4 gives Sender, while columns 0 and 3 are ignored. A DBNull in
        /// column 1 or 4 makes GetString throw, and that is wrapped with the same message that
        /// GetPendingDocuments uses.
        /// </summary>
        public static List<RequestItemModel> GetRequestItems(Guid documentId)
        {
            List<RequestItemModel> res = new List<RequestItemModel>();
            try
            {
                var cmd = new RussianPostTableAdapter(ref DbConnectionManager.Connection).selectComplexCommand;
                DbAdapterHelper.AddValueParameter(cmd, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        RequestItemModel rItem = new RequestItemModel();
                        rItem.Title = dr.GetString(1);
                        // RequestType keeps its default value when column 2 is DBNull.
                        if (!dr.IsDBNull(2))
                        {
                            rItem.RequestType = dr.GetInt16(2);
                        }
                        rItem.Sender = dr.GetString(4);
                        res.Add(rItem);
                    }
                }
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                var ex = caught;
                throw new DataAccessException(StringTable.PendingDocumentsError(), ex);
            }
            return res;
        }

        /// <summary>
        /// Loads rows from byIdCommand bound to documentId and to a boolean flag parameter. A
        /// non-empty filter is appended to the command text between FilterClauseStart and
        /// FilterClauseEnd.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsByFilter(Guid documentId, string filter, bool flag)
        {
            try
            {
                RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.byIdCommand;
                if (Operators.CompareString(filter, string.Empty, false) != 0)
                {
                    IDbCommand command = adapter.DataAdapter.SelectCommand;
                    // The text is changed before the parameters are bound, so any parameter names
                    // used inside filter must match the two bound below or be absent.
                    command.CommandText = command.CommandText + StringTable.FilterClauseStart() + filter + StringTable.FilterClauseEnd();
                }
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.FilterFlagParameter(), RecordHelper.ToDbValue(flag));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsByFilterError(), error);
            }
        }

        /// <summary>
        /// Returns the highest global sequence number found in the numbers of documentId's existing
        /// numbered documents, or 0 when there are none. The number is cut out of each stored
        /// Number using the procedure's template (TextValue11) split at the global-number token.
        /// </summary>
        public static long GetMaxDocumentNumber(Guid documentId)
        {
            List<string> numbers;
            try
            {
                IncomingMailDataSet.IncomingMailDataTable table = GetDocumentsByFilter(documentId, StringTable.NumberedDocumentsFilter(), false).IncomingMailTable;
                // Collects every row's Number text; rows are not ordered, because only the maximum
                // is needed.
                numbers = table.Select((row) => row.Number).ToList();
                // This early return keeps Max() from running on an empty array, which would throw.
                if (numbers.Count == 0)
                {
                    return 0L;
                }
                // Indexing row 0 throws when the procedure has no row; that surfaces as
                // DataAccessException.
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(documentId).ManagerProcedureTable[0];
                // Example: stored numbers that yield 3, 12 and an unparsable value (0) give 12, so
                // FormatDocumentNumber would issue 13.
                return ExtractNumbers(numbers.ToArray(), procedure.TextValue11, StringTable.GlobalNumberToken()).Max();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.MaxDocumentNumberError(), error);
            }
        }

        /// <summary>
        /// Same as GetMaxDocumentNumber, but limited to documents matched by YearStartFilter with
        /// the start of the clock's current year bound, and the number is cut at the yearly-number
        /// token.
        /// </summary>
        public static long GetMaxDocumentNumberForYear(Guid documentId, ITimestamped clock)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                DateTime now = clock.GetTimestamp();
                // The bound is midnight on January 1 of the clock's year, so the result resets to
                // 0 when a new year's first document is numbered.
                DateTime yearStart = new DateTime(now.Year, 1, 1);
                adapter.DataAdapter.SelectCommand = adapter.byIdCommand;
                IDbCommand command = adapter.DataAdapter.SelectCommand;
                // The filter text is appended to the command of an adapter built in this call,
                // before the two parameters are bound.
                command.CommandText = command.CommandText + StringTable.YearStartFilter();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.YearStartParameter(), RecordHelper.ToDbValue(yearStart));
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.Fill(result);
                IncomingMailDataSet.IncomingMailDataTable table = result.IncomingMailTable;
                List<string> numbers = table.Select((row) => row.Number).ToList();
                if (numbers.Count == 0)
                {
                    return 0L;
                }
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(documentId).ManagerProcedureTable[0];
                return ExtractNumbers(numbers.ToArray(), procedure.TextValue11, StringTable.YearlyNumberToken()).Max();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.MaxYearlyNumberError(), error);
            }
        }

        /// <summary>
        /// Turns stored document numbers into integers, one per input value and in the same order.
        /// Without a template, each value is parsed whole. With a template, two regexes built from
        /// the template text before and after token strip the surrounding text, and what remains is
        /// parsed. A value that fails to parse contributes 0, because TryParse sets its out
        /// argument to 0 on failure.
        /// </summary>
        private static int[] ExtractNumbers(string[] values, string template, string token)
        {
            List<int> numbers = new List<int>();
            var number = 0;
            if (string.IsNullOrEmpty(template))
            {
                foreach (string value in values)
                {
                    // Example: values "7", "10" and "A5" give 7, 10 and 0.
                    int.TryParse(value, out number);
                    numbers.Add(number);
                }
            }
            else
            {
                // Applies the StringTable escape replacement to the template before it is split
                // and turned into regex text.
                template = template.Replace(StringTable.PatternEscapeSource(), StringTable.PatternEscapeTarget());
                // Splitting with a limit of 2 yields the text before the first occurrence of token
                // and everything after it. When token is absent, the whole template is a single
                // part.
                List<Regex> patterns = BuildNumberPatterns(Strings.Split(template, token, 2));
                foreach (string value in values)
                {
                    var digits = value;
                    if (!string.IsNullOrEmpty(template))
                    {
                        // The first pattern removes the leading part and the second removes the
                        // trailing part. The order matches how BuildNumberPatterns adds them.
                        digits = patterns[0].Replace(value, string.Empty);
                        digits = patterns[1].Replace(digits, string.Empty);
                    }
                    int.TryParse(digits, out number);
                    numbers.Add(number);
                }
            }
            return numbers.ToArray();
        }

        /// <summary>
        /// Builds exactly two regexes from the template parts: the first strips text at the start
        /// of a value and the second strips text at its end. With two parts, the prefix is anchored
        /// with RegexLineStart and the suffix with RegexLineEnd. parts[0] always exists, because
        /// the split above returns at least one element.
        /// </summary>
        private static List<Regex> BuildNumberPatterns(string[] parts)
        {
            List<Regex> patterns = new List<Regex>();
            string prefix = ToRegexPattern(parts[0]);
            // With a single part, the token was not found, and the branch depends on whether
            // RegexLineStart matches inside the converted prefix.
            if (parts.Length == 1)
            {
                var lineStart = new Regex(StringTable.RegexLineStart());
                // When the line-start regex matches the prefix, that prefix is used as a leading
                // pattern and the trailing pattern is RegexLineEnd alone.
                if (lineStart.Match(prefix).Length > 0)
                {
                    patterns.Add(new Regex(StringTable.RegexLineStart() + prefix));
                    patterns.Add(new Regex(StringTable.RegexLineEnd()));
                }
                else
                {
                    // Otherwise the bare line-start regex is the first pattern, and the prefix
                    // anchored with RegexLineEnd becomes the trailing pattern.
                    patterns.Add(lineStart);
                    patterns.Add(new Regex(prefix + StringTable.RegexLineEnd()));
                }
                return patterns;
            }
            string suffix = ToRegexPattern(parts[1]);
            patterns.Add(new Regex(StringTable.RegexLineStart() + prefix));
            patterns.Add(new Regex(suffix + StringTable.RegexLineEnd()));
            return patterns;
        }

        /// <summary>
        /// Converts template text into regex text by replacing the short-year, full-year,
        /// global-number and yearly-number tokens with their StringTable patterns. Both number
        /// tokens map to the same NumberPattern, so the token not being extracted is matched as
        /// ordinary text that gets stripped. An empty template is returned unchanged.
        /// </summary>
        private static string ToRegexPattern(string template)
        {
            string pattern;
            if (template.Length > 0)
            {
                // Short-year is replaced before full-year, and the replacements run in this fixed
                // chain, so a change to any token value must keep them from overlapping.
                pattern = template.Replace(StringTable.ShortYearToken(), StringTable.ShortYearPattern()).Replace(StringTable.FullYearToken(), StringTable.FullYearPattern()).Replace(StringTable.GlobalNumberToken(), StringTable.NumberPattern()).Replace(StringTable.YearlyNumberToken(), StringTable.NumberPattern());
            }
            else
            {
                pattern = template;
            }
            return pattern;
        }

        /// <summary>
        /// Loads rows by documentId and the status flag using the adapter's updateCommand as the
        /// select command. The parameters are added to the same command object that is then
        /// assigned, so binding before assigning changes nothing.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsByStatus(Guid documentId, bool status)
        {
            RussianPostTableAdapter adapter = null;
            IncomingMailDataSet result = new IncomingMailDataSet();
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.updateCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.updateCommand, StringTable.StatusParameter(), status);
                adapter.DataAdapter.SelectCommand = adapter.updateCommand;
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsByStatusError(), error);
            }
        }

        /// <summary>
        /// Loads rows by documentId and the active flag, running the adapter's countCommand as the
        /// select command.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsByActiveStatus(Guid documentId, bool active)
        {
            RussianPostTableAdapter adapter = null;
            IncomingMailDataSet result = new IncomingMailDataSet();
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.countCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.countCommand, StringTable.ActiveParameter(), active);
                adapter.DataAdapter.SelectCommand = adapter.countCommand;
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsByActiveStatusError(), error);
            }
        }

        /// <summary>
        /// Loads rows by documentId with the active-flag parameter always set to true, running the
        /// adapter's deleteCommand as the select command. The adapter is built before the try
        /// block, so its failures are not wrapped.
        /// </summary>
        public static IncomingMailDataSet GetActiveDocuments(Guid documentId)
        {
            RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
            IncomingMailDataSet result = new IncomingMailDataSet();
            try
            {
                DbAdapterHelper.AddValueParameter(adapter.deleteCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.deleteCommand, StringTable.ActiveFlagParameter(), true);
                adapter.DataAdapter.SelectCommand = adapter.deleteCommand;
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.ActiveDocumentsError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectOpenCommand for documentId and ownerId, with ownerId bound to the
        /// generic id parameter.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsByOwnerId(Guid documentId, Guid ownerId)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectOpenCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(ownerId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsByOwnerError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectClosedCommand for documentId, with date bound to the date
        /// parameter.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsSince(Guid documentId, DateTime date)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectClosedCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsSinceError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectPendingCommand for documentId, a date and ownerId. The owner is
        /// again bound to the id parameter.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsSinceForOwner(Guid documentId, DateTime date, Guid ownerId)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectPendingCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(ownerId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsSinceForOwnerError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectArchivedCommand for documentId and ownerId.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsForOwner(Guid documentId, Guid ownerId)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectArchivedCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(ownerId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsForOwnerError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectTransferCommand for documentId and date, binding the same date
        /// parameter name as GetDocumentsSince.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsAfter(Guid documentId, DateTime date)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectTransferCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsAfterError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectReturnCommand for documentId, a date and ownerId bound to the id
        /// parameter.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsAfterForOwner(Guid documentId, DateTime date, Guid ownerId)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectReturnCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(ownerId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsAfterForOwnerError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectDeliveredCommand for documentId and ownerId on the connection the
        /// caller gives. Unlike GetDocumentsWithConnection, a null connection is not replaced here.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsForOwnerConnection(Guid documentId, Guid ownerId, IDbConnection connection)
        {
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectDeliveredCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), documentId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), ownerId);
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsForOwnerConnectionError(), error);
            }
        }

        /// <summary>
        /// Returns the byDateCommand scalar for documentId plus one, and 1 when the scalar is
        /// DBNull. Only building the adapter and binding the parameter can raise
        /// DataAccessException here. Any failure while executing or converting the scalar is
        /// swallowed, and the method returns 1.
        /// </summary>
        public static long GetNextDocumentNumber(Guid documentId)
        {
            RussianPostTableAdapter adapter;
            object value;
            long next;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.byDateCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                try
                {
                    value = RuntimeHelpers.GetObjectValue(adapter.byDateCommand.ExecuteScalar());
                    // A null scalar is not DBNull. It converts to 0 in the line below and also
                    // gives 1.
                    if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(value)))
                    {
                        return 1L;
                    }
                    // Example: a scalar of 41 gives 42. The checked addition throws
                    // OverflowException at long.MaxValue, and the inner catch turns that into 1.
                    return checked(Conversions.ToLong(value) + 1L);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    // The error recorded on the line above is cleared again, so callers see no
                    // project error for this fallback.
                    next = 1L;
                    ProjectData.ClearProjectError();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.NextDocumentNumberError(), error);
            }
            return next;
        }

        /// <summary>
        /// Fills a number template: the short-year token becomes the last two digits of the clock's
        /// year, the full-year token becomes the whole year, and the global and yearly tokens
        /// become their maxima plus one. Example: global max 41, yearly max 6 and a year string
        /// whose last two digits are 31 turn a template holding all four tokens into 31, the full
        /// year, 42 and 7. A null clock is replaced by a new TimestampSource.
        /// </summary>
        public static string FormatDocumentNumber(Guid documentId, string template, ITimestamped clock = null)
        {
            try
            {
                if (clock == null)
                {
                    clock = new TimestampSource();
                }
                // Both maxima are read from documents already stored, so the number issued depends
                // on what earlier callers have saved.
                long globalMax = GetMaxDocumentNumber(documentId);
                long yearlyMax = GetMaxDocumentNumberForYear(documentId, clock);
                string year = clock.GetTimestamp().Year.ToString();
                // Substring(2, 2) expects a year of at least four digits. A shorter year string
                // throws, and that surfaces as DataAccessException.
                return template.Replace(StringTable.ShortYearToken(), year.Substring(2, 2)).Replace(StringTable.FullYearToken(), year).Replace(StringTable.GlobalNumberToken(), checked(globalMax + 1L).ToString()).Replace(StringTable.YearlyNumberToken(), checked(yearlyMax + 1L).ToString());
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.FormatDocumentNumberError(), error);
            }
        }

        /// <summary>
        /// Chooses how documentId's next number is made. When the procedure's column 25 is null or
        /// TextValue11 is blank after trimming, it uses the plain counter from
        /// GetNextDocumentNumber. Otherwise it uses FormatDocumentNumber with TextValue11 as the
        /// template.
        /// </summary>
        public static string GetDocumentNumber(Guid documentId, ITimestamped clock = null)
        {
            try
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(documentId).ManagerProcedureTable[0];
                // The null check runs first, so Trim is not reached when IsColumn25Null is true.
                if (procedure.IsColumn25Null() || string.IsNullOrEmpty(procedure.TextValue11.Trim()))
                {
                    return Conversions.ToString(GetNextDocumentNumber(documentId));
                }
                return FormatDocumentNumber(documentId, procedure.TextValue11, clock);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentNumberError(), error);
            }
        }

        /// <summary>
        /// Runs selectRecordCommand, installed as the update command, to set ownerId on documentId
        /// in a transaction that this method always opens and commits itself.
        /// </summary>
        public static void UpdateDocumentOwner(Guid documentId, Guid ownerId)
        {
            RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand = adapter.selectRecordCommand;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.OwnerParameter(), RecordHelper.ToDbValue(ownerId));
                // The command runs directly and its affected-row count is ignored, so a documentId
                // that matches nothing still commits without error.
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateDocumentOwnerError(), error);
            }
        }

        /// <summary>
        /// Writes the Modified rows of IncomingMailTable with the adapter's default UpdateCommand.
        /// When there are no Modified rows, it returns before any adapter, connection or
        /// transaction is touched. Transaction ownership follows the same rule as InsertDocument.
        /// </summary>
        public static void SaveModifiedDocuments(IncomingMailDataSet dataSet, System.Data.IDbTransaction transaction = null)
        {
            DataTable changes = dataSet.IncomingMailTable.GetChanges(DataRowState.Modified);
            if (changes == null || changes.Rows.Count == 0)
            {
                return;
            }
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                // The dataset copy returned by GetChanges is sent, so the original rows stay
                // Modified and a later call would send them again unless the caller accepts the
                // changes.
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                if (transaction == null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.SaveDocumentsError(), error);
            }
        }

        /// <summary>
        /// Like SaveModifiedDocuments, but it always opens and commits its own transaction and
        /// swaps in updateRussianPostCommand as the update command.
        /// </summary>
        public static void SaveChangedDocuments(IncomingMailDataSet dataSet)
        {
            DataTable changes = dataSet.IncomingMailTable.GetChanges(DataRowState.Modified);
            if (changes == null || changes.Rows.Count == 0)
            {
                return;
            }
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand = adapter.updateRussianPostCommand;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.SaveDocumentsError(), error);
            }
        }

        /// <summary>
        /// Deletes the records held by RecordRepository3 for documentId, then deletes the document
        /// row in a transaction of its own. The first call runs outside that transaction and
        /// outside the try block, so its failures are not wrapped, and a later failure of the row
        /// delete does not undo it.
        /// </summary>
        public static void DeleteDocument(Guid documentId)
        {
            RecordRepository3.DeleteByGuid(documentId);
            RussianPostTableAdapter adapter = null;
            try
            {
                adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DeleteCommand.Transaction = adapter.Transaction;
                // The id parameter is bound to the DeleteCommand after it has joined the
                // transaction, and that command then runs directly, not through Update.
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(documentId));
                adapter.DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteDocumentError(), error);
            }
        }

        /// <summary>
        /// Sets a flag on documentId by running selectLastCommand as the update command, inside
        /// either its own transaction or one supplied by the caller. It commits only a transaction
        /// it opened itself.
        /// </summary>
        public static void UpdateDocumentFlag(Guid documentId, bool flag, IDbTransaction transaction = null)
        {
            RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.UpdateCommand = adapter.selectLastCommand;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.FlagParameter(), RecordHelper.ToDbValue(flag));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(documentId));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                // When the root cause is a SocketException, that exception is rethrown bare,
                // without rollback or wrapping, so callers can tell a network failure apart from a
                // data error.
                if (error.GetBaseException() is System.Net.Sockets.SocketException)
                {
                    throw error.GetBaseException() as System.Net.Sockets.SocketException;
                }
                // This rollback also runs on a caller-supplied transaction, unlike InsertDocument
                // and SaveModifiedDocuments.
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateFlagError(), error);
            }
        }

        /// <summary>
        /// Loads rows from selectTrackingCommand for documentId with from and to bound to separate
        /// date parameters. Whether each bound is inclusive is decided by that command's text.
        /// </summary>
        public static IncomingMailDataSet GetDocumentsBetween(Guid documentId, DateTime from, DateTime to)
        {
            try
            {
                RussianPostTableAdapter adapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
                IncomingMailDataSet result = new IncomingMailDataSet();
                adapter.DataAdapter.SelectCommand = adapter.selectTrackingCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(documentId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateFromParameter(), RecordHelper.ToDbValue(from));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateToParameter(), RecordHelper.ToDbValue(to));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.DocumentsBetweenError(), error);
            }
        }
    }
}
