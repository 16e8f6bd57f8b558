/*
 * Reads and writes MailOutDataSet rows through MailRegistryAdapter, and builds the registration
 * numbers those rows carry. Every loader follows the same path: it creates an adapter on a
 * connection, selects one of the adapter's prepared commands, binds parameters (most often the
 * procedure Guid under StringTable.LocalText649()), fills a new dataset and wraps any failure in
 * DataAccessException. The writers open a ReadCommitted transaction unless the caller passes one
 * in, and they commit only the transactions they opened. GenerateNumber either returns the next
 * sequence number or fills the procedure's TextValue12 template. To do that it first reads back
 * the highest counters already stored in Subject values, using regexes built from that same
 * template. Most calls share DbConnectionManager.Connection; a few accept another connection or
 * open their own.
 */
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using App.Schema;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace DataAccess
{
    /// <summary>
    /// All members are static, so calls share no state here beyond the Log field and the connection
    /// held by DbConnectionManager.
    /// </summary>
    [ComVisible(true)]
    public class RecordRepository3
    {
        private const string GlobalNumberToken = "%ng%";
        private const string YearNumberToken = "%ny%";
        private const string FullYearToken = "%Y%";
        private const string ShortYearToken = "%y%";

        /// <summary>
        /// One logger for the whole class, created once when the type initializes. Within this
        /// class only LoadByGuid writes to it.
        /// </summary>
        private static ILog Log = LogFactory.A();

        /// <summary>
        /// Fills a dataset from the adapter's SecondaryCommand with no parameters bound. The
        /// optional connection lets callers read inside their own connection scope instead of the
        /// shared one.
        /// </summary>
        public static MailOutDataSet LoadAll(IDbConnection connection = null)
        {
            MailOutDataSet result;
            try
            {
                // A null argument falls back to the shared connection, so the default call and an
                // explicit shared-connection call behave the same.
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }

                // The connection goes by ref, so the adapter constructor can replace the local
                // variable. When the argument was null, that variable holds the shared connection
                // value.
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                // The caught exception becomes the inner exception and the message comes from
                // StringTable. Every loader below uses this same wrap-and-rethrow shape, so
                // callers only need to catch DataAccessException.
                DataAccessException error = new DataAccessException(StringTable.aLz(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Loads the rows matched by the base SelectCommand for one record id, bound under
        /// StringTable.aaP(). Each call first logs a warning naming this class.
        /// </summary>
        public static MailOutDataSet LoadByGuid(Guid id)
        {
            Log.WarnFormat(StringTable.ue(), typeof(RecordRepository3).Name);
            MailOutDataSet result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                // The cast reads SelectCommand as declared on AdapterBase. If MailRegistryAdapter
                // hides that member with its own, this call gets the base command, while the later
                // loaders read adapter.SelectCommand directly.
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBw(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Runs a raw query from StringTable.alB() on the shared connection, with no transaction.
        /// It returns one display string per row: the row's label, a separator, then the kind name
        /// of the asset whose Guid the row holds.
        /// </summary>
        public static IEnumerable<string> ListLabelsByGuid(Guid id)
        {
            string query = StringTable.alB();
            IEnumerable<string> result;
            try
            {
                using (IDbCommand command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = query;
                    DbAdapterHelper.AddValueParameter(command, StringTable.wK(), id);
                    using IDataReader reader = command.ExecuteReader();
                    List<string> list = new List<string>();
                    while (reader.Read())
                    {
                        Guid assetId;
                        // A null or DBNull asset column becomes Guid.Empty, and that empty Guid is
                        // still passed to FindAssetType. Such rows stay in the result rather than
                        // being skipped.
                        if (reader[StringTable.CachedString742()] == null || reader[StringTable.CachedString742()] is DBNull)
                        {
                            Guid guid = default;
                            assetId = guid;
                        }
                        else
                        {
                            assetId = (Guid)reader[StringTable.CachedString742()];
                        }

                        // The asset type is looked up once per row, so a result with many rows
                        // makes as many lookups.
                        string kindName = RecordHelper.GetAssetKindName(RecordHelper.FindAssetType(assetId, null));
                        object label = reader[StringTable.Ks()];
                        // The label is concatenated as an object, so it goes through ToString. A
                        // DBNull label turns into an empty string, giving a line that starts with
                        // the separator.
                        list.Add(label + StringTable.LocalText487() + kindName);
                    }

                    // The list is complete before the using blocks dispose the reader and command,
                    // so the caller never enumerates over a closed reader.
                    result = list;
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alb(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Loads rows for a procedure, optionally narrowed by a filter fragment, and binds the flag
        /// under StringTable.aaV(). GetMaxMatchedNumber calls this with a fixed StringTable filter
        /// and flag false.
        /// </summary>
        public static MailOutDataSet LoadByGuidAndFilter(Guid procedureId, string filter, bool flag)
        {
            MailOutDataSet result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                // A null or empty filter leaves the command text as it is. Otherwise the filter
                // text is pasted into the SQL as given, between StringTable.aau() and
                // StringTable.aB().
                if (!string.IsNullOrEmpty(filter))
                {
                    adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText + StringTable.aau() + filter +
                                                                    StringTable.aB();
                }

                // This parameter is added after the command text changes, so it binds the same way
                // whether or not a filter was appended.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaV(), RecordHelper.ToDbValue(flag));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBX(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Same as LoadByGuidAndFilter but without the flag parameter; only the procedure Guid is
        /// bound.
        /// </summary>
        public static MailOutDataSet LoadByGuidAndText(Guid procedureId, string filter)
        {
            MailOutDataSet result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                if (!string.IsNullOrEmpty(filter))
                {
                    adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText + StringTable.aau() + filter +
                                                                    StringTable.aB();
                }

                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alA(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectReplyCountCommand with a procedure Guid, two dates and a flag. The date
        /// parameters are created typed as DbType.DateTime with size 0 and StringTable.abB(), and
        /// their values are set afterwards.
        /// </summary>
        public static MailOutDataSet LoadByDateRangeFlagged(Guid procedureId, DateTime from, DateTime to, bool flag)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectReplyCountCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddSizedParameter(adapter.DataAdapter.SelectCommand, StringTable.aax(), DbType.DateTime, 0, StringTable.abB());
                // The value goes in through late binding: the member named by StringTable.ua() on
                // the parameter is set to from. The same two-step pattern follows for to.
                NewLateBinding.LateSetComplex(adapter.DataAdapter.SelectCommand.Parameters[StringTable.aax()], null, StringTable.ua(),
                    new object[] { from }, null, null, false, true);
                DbAdapterHelper.AddSizedParameter(adapter.DataAdapter.SelectCommand, StringTable.alC(), DbType.DateTime, 0, StringTable.abB());
                NewLateBinding.LateSetComplex(adapter.DataAdapter.SelectCommand.Parameters[StringTable.alC()], null, StringTable.ua(),
                    new object[] { to }, null, null, false, true);
                // The flag is bound as the raw bool here, not through RecordHelper.ToDbValue as in
                // the other loaders.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaQ(), flag);
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alc(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectAttachmentListCommand. The second parameter is always true, so callers cannot
        /// ask for the opposite case through this method.
        /// </summary>
        public static MailOutDataSet LoadActive(Guid procedureId)
        {
            MailOutDataSet result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.SelectCommand = adapter.SelectAttachmentListCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBc(), RecordHelper.ToDbValue(true));
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alD(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectMailTypeCommand with the procedure Guid and a flag under StringTable.aBb().
        /// The dataset is created before the try block, but only the filled one is returned.
        /// </summary>
        public static MailOutDataSet LoadByGuidAndFlag(Guid procedureId, bool flag)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet dataSet = new MailOutDataSet();
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.SelectCommand = adapter.SelectMailTypeCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBb(), RecordHelper.ToDbValue(flag));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.ald(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectOutgoingCommand for one procedure. As in LoadAll, a null connection falls
        /// back to the shared one.
        /// </summary>
        public static MailOutDataSet LoadByGuidOn(Guid procedureId, IDbConnection connection = null)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }

                adapter = new MailRegistryAdapter(ref connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectOutgoingCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBD(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectRussianPostCommand bound to a procedure and a date range. The declared return
        /// type is object, but the value is always the filled MailOutDataSet, so callers must cast
        /// it.
        /// </summary>
        public static object LoadObjectByDateRange(Guid procedureId, DateTime from, DateTime to)
        {
            MailRegistryAdapter adapter = null;
            object result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectRussianPostCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aax(), RecordHelper.ToDbValue(from));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.alC(), RecordHelper.ToDbValue(to));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alE(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectMailInRegistryCommand, bound to a procedure Guid and a record Guid under
        /// StringTable.aaP().
        /// </summary>
        public static MailOutDataSet LoadByGuidPair(Guid procedureId, Guid id)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectMailInRegistryCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBd(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectRecipientCommand, bound to a procedure Guid and a date under
        /// StringTable.ale().
        /// </summary>
        public static MailOutDataSet LoadByGuidAndDate(Guid procedureId, DateTime date)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectRecipientCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ale(), RecordHelper.ToDbValue(date));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alF(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectSenderCommand with a procedure, a date and a record Guid.
        /// </summary>
        public static MailOutDataSet LoadByGuidDateAndGuid(Guid procedureId, DateTime date, Guid id)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectSenderCommand;
                // The procedure Guid is passed as is here, while the date and id go through
                // RecordHelper.ToDbValue.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), procedureId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ale(), RecordHelper.ToDbValue(date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alf(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectStatusCommand, bound to a procedure Guid and a record Guid.
        /// </summary>
        public static MailOutDataSet LoadByLinkedGuid(Guid procedureId, Guid id)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectStatusCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBf(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectTrackingCommand, bound to a procedure Guid and a date.
        /// </summary>
        public static MailOutDataSet LoadByDateForGuid(Guid procedureId, DateTime date)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectTrackingCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ale(), RecordHelper.ToDbValue(date));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alG(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectArchiveCommand with the same three parameters as LoadByGuidDateAndGuid, and
        /// also passes the procedure Guid without conversion.
        /// </summary>
        public static MailOutDataSet LoadByDateAndLinkedGuid(Guid procedureId, DateTime date, Guid id)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectArchiveCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), procedureId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ale(), RecordHelper.ToDbValue(date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alg(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectDeliveryCommand. Both Guids are bound as is: the procedure under LocalText649
        /// and the related id under StringTable.aaq().
        /// </summary>
        public static MailOutDataSet LoadByTwoGuids(Guid procedureId, Guid relatedId)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectDeliveryCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), procedureId);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaq(), relatedId);
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBH(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Adds text about pending documents to the Host column of matching rows in the caller's
        /// dataset, changing those rows in place. Rows with no matching document keep their Host
        /// value.
        /// </summary>
        public static void AssignLabelsToRows(Guid procedureId, ref MailOutDataSet dataSet)
        {
            try
            {
                // A separate connection is opened and disposed for the document lookup, so this
                // read does not use the shared connection.
                using (IDbConnection connection = DbConnectionManager.CreateConfiguredConnection())
                {
                    connection.Open();
                    IncomingMailDataSet documents = DocumentRepository.GetPendingDocuments(procedureId, connection);
                    // Indexes the caller's rows by Id. ToDictionary throws on a duplicate Id, and
                    // that exception is then wrapped like any other failure.
                    var dictionary = (from row in dataSet.MailOutTable
                    select new { Key = row.Id, Value = row }).ToDictionary(i => i.Key, i => i.Value);

                    foreach (IncomingMailDataSet.IncomingMailRow current in documents.A)
                    {
                        MailOutDataSet.MailOutRow mailRow = null;
                        // TryGetValue leaves mailRow null when no row has that key, and the
                        // document is then ignored.
                        dictionary.TryGetValue(current.f, out mailRow);
                        if (mailRow != null && mailRow != null)
                        {
                            // The text starts with StringTable.aas() and the document value. The
                            // short date is added only when current.R() returns false.
                            string str = StringTable.aas() + current.B;
                            if (!current.R())
                            {
                                str = str + StringTable.Vi() + current.D.ToShortDateString();
                            }

                            // Empty or null Host takes the text as it is; otherwise the text is
                            // appended after StringTable.aaT(). With two matching documents X and
                            // Y, Host ends as X, separator, Y. Each assignment marks an unchanged
                            // row Modified, so a later update call will send it.
                            if (mailRow.IsHostNull() || string.IsNullOrEmpty(mailRow.Host))
                            {
                                mailRow.Host = str;
                            }
                            else
                            {
                                mailRow.Host = mailRow.Host + StringTable.aaT() + str;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alH(), ex);
                throw error;
            }
        }

        /// <summary>
        /// Uses SelectWithReplyCommand for one procedure. The connection fallback runs before the
        /// try block, so no exception can arise from it.
        /// </summary>
        public static MailOutDataSet LoadByGuidUsing(Guid procedureId, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }

            MailOutDataSet result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectWithReplyCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alh(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectMailInfoCommand, bound to a procedure Guid and a reply Guid under
        /// StringTable.aBo().
        /// </summary>
        public static MailOutDataSet LoadByGuidAndRelated(Guid procedureId, Guid replyId)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectMailInfoCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBo(), RecordHelper.ToDbValue(replyId));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alI(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Runs the adapter's UpdateRussianPostIdByMailId command through Fill, with a name under
        /// StringTable.aBr() and an id. Whatever rows that command returns end up in the dataset.
        /// </summary>
        public static MailOutDataSet LoadByNameAndGuid(string name, Guid id)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.UpdateRussianPostIdByMailId;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBr(), RecordHelper.ToDbValue(name));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBS(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Runs UpdateRussianPostInfoByRussianPostId through Fill, binding a name, a double amount
        /// and a text value. The text is bound under StringTable.aBr(), the name that
        /// LoadByNameAndGuid uses for its name.
        /// </summary>
        public static MailOutDataSet LoadByNameAmountAndText(string name, double amount, string text)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.UpdateRussianPostInfoByRussianPostId;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ali(), RecordHelper.ToDbValue(name));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.alJ(), RecordHelper.ToDbValue(amount));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBr(), RecordHelper.ToDbValue(text));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alj(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Creates a detached row with a fresh Guid Id. The row is not added to the table, so the
        /// caller must add it before InsertRecord can find it among the Added changes.
        /// </summary>
        public static MailOutDataSet.MailOutRow NewRecord(MailOutDataSet dataSet)
        {
            MailOutDataSet.MailOutRow row = dataSet.MailOutTable.NewMailOutRow();
            row.Id = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Sends every Added row of the table in one ReadCommitted transaction and returns the Id
        /// of the first of them. The transaction is set only on InsertCommand, which is the command
        /// that Added rows use.
        /// </summary>
        public static Guid InsertRecord(MailOutDataSet dataSet)
        {
            MailRegistryAdapter adapter = null;
            Guid id;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                // GetChanges returns a copy and returns null when nothing was added. In that case
                // the Rows[0] access throws, and the transaction is rolled back.
                MailOutDataSet.MailOutDataTable added = (MailOutDataSet.MailOutDataTable)dataSet.MailOutTable.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(adapter.DataAdapter, added);
                // The Id is read from the copy, which holds the same value that NewRecord assigned
                // to the original row. Row states in dataSet itself are left as they were.
                MailOutDataSet.MailOutRow row = (MailOutDataSet.MailOutRow)added.Rows[0];
                adapter.Transaction.Commit();
                id = row.Id;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBx(), ex);
                // Rolling back before throwing releases the transaction's locks; the wrapped error
                // is then thrown.
                adapter.Transaction.Rollback();
                throw error;
            }

            return id;
        }

        /// <summary>
        /// Deletes the dataset's Deleted rows in one transaction, using
        /// DeleteMailOutFromMailRegistryCommand scoped to a procedure. The id argument is not bound
        /// as a value; the id parameter is added with DbType.Guid and StringTable.alK() instead.
        /// </summary>
        public static void DeleteRecord(MailOutDataSet dataSet, Guid procedureId, Guid id)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.DeleteCommand = adapter.DeleteMailOutFromMailRegistryCommand;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.DeleteCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddSizedParameter(adapter.DataAdapter.DeleteCommand, StringTable.aaP(), DbType.Guid, 0, StringTable.alK());
                // DataSet.GetChanges returns null when no rows are Deleted, so this method expects
                // at least one pending deletion.
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Deleted));
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alk(), ex);
                adapter.Transaction.Rollback();
                throw error;
            }
        }

        /// <summary>
        /// Sends the Modified rows through the adapter's default UpdateCommand. The caller may
        /// supply a connection, a transaction, or both; when they supply both, the transaction is
        /// expected to belong to that connection.
        /// </summary>
        public static void UpdateRecords(MailOutDataSet dataSet, IDbTransaction transaction = null, IDbConnection connection = null)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }

                adapter = new MailRegistryAdapter(ref connection);
                // A transaction passed in belongs to the caller, who commits it. Only a
                // transaction created here is committed below.
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alL(), ex);
                // Rolls back only the transaction this method opened, and only if the adapter and
                // transaction exist. A caller's transaction is left for the caller to handle.
                if (transaction == null && adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }

                throw error;
            }
        }

        /// <summary>
        /// Like UpdateRecords, but always uses the shared connection and swaps in
        /// Update396_3991Command. That means the Modified rows are written by a different
        /// statement.
        /// </summary>
        public static void SaveModifiedRows(MailOutDataSet dataSet, IDbTransaction transaction = null)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }

                adapter.DataAdapter.UpdateCommand = adapter.Update396_3991Command;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alL(), ex);
                // Rollback is tied to whether the caller passed a transaction. When one was passed
                // in, it is left for the caller.
                if (transaction == null)
                {
                    adapter.Transaction.Rollback();
                }

                throw error;
            }
        }

        /// <summary>
        /// Sets one flag value for one record id through UpdateHasPinnedFileCommand, executed
        /// directly rather than through DataAdapter.Update. It uses the caller's transaction when
        /// one is given.
        /// </summary>
        public static void UpdateFlag(Guid id, bool value, IDbTransaction transaction = null)
        {
            // The adapter is built outside the try block, so a failure while constructing it is
            // not wrapped in DataAccessException.
            MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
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

                adapter.DataAdapter.UpdateCommand = adapter.UpdateHasPinnedFileCommand;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.VH(), RecordHelper.ToDbValue(value));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.Vh(), ex);
                Exception baseException;
                // When the innermost exception is a SocketException, that exception is thrown as
                // it is. No DataAccessException wraps it, and the rollback below is skipped.
                if ((baseException = ex.GetBaseException()) is System.Net.Sockets.SocketException)
                {
                    System.Net.Sockets.SocketException socketException = (System.Net.Sockets.SocketException)baseException;
                    throw socketException;
                }

                // This rollback runs whether or not the transaction came from the caller, so a
                // failure here also rolls back a transaction the caller passed in.
                adapter.Transaction.Rollback();
                throw error;
            }
        }

        /// <summary>
        /// Runs CleanReplyIdCommand with the id under StringTable.aaq(), in its own transaction.
        /// This is the same parameter name LoadByTwoGuids uses for its related id.
        /// </summary>
        public static void DeleteByGuid(Guid id)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.CleanReplyIdCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.CleanReplyIdCommand, StringTable.aaq(), RecordHelper.ToDbValue(id));
                adapter.CleanReplyIdCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.all(), ex);
                adapter.Transaction.Rollback();
                throw error;
            }
        }

        /// <summary>
        /// Runs AddMailToMailRegistryCommand, binding replyId under StringTable.aBo() and id under
        /// StringTable.aaP(). It executes as a single statement in its own transaction.
        /// </summary>
        public static void UpdateByGuidPair(Guid replyId, Guid id)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.AddMailToMailRegistryCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.AddMailToMailRegistryCommand, StringTable.aBo(), RecordHelper.ToDbValue(replyId));
                DbAdapterHelper.AddValueParameter(adapter.AddMailToMailRegistryCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                adapter.AddMailToMailRegistryCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alM(), ex);
                adapter.Transaction.Rollback();
                throw error;
            }
        }

        /// <summary>
        /// Executes the DeleteCommand declared on AdapterBase for one id, in its own transaction,
        /// without going through a dataset.
        /// </summary>
        public static void RemoveByGuid(Guid id)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBy(), ex);
                adapter.Transaction.Rollback();
                throw error;
            }
        }

        /// <summary>
        /// Puts DeleteFromMailRegistryCommand in the base DeleteCommand slot, then runs it with the
        /// reply Guid and procedure Guid. The name does not match the effect: the statement that
        /// runs is this delete command.
        /// </summary>
        public static void UpdateWithGuidPair(Guid replyId, Guid procedureId)
        {
            MailRegistryAdapter adapter = null;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).DeleteCommand = adapter.DeleteFromMailRegistryCommand;
                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.aBo(), RecordHelper.ToDbValue(replyId));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBy(), ex);
                adapter.Transaction.Rollback();
                throw error;
            }
        }

        /// <summary>
        /// Returns the Id of the first row that SelectDocumentCommand yields for a document, or
        /// Guid.Empty when there is none. Which row comes first depends on the command's ordering.
        /// </summary>
        public static Guid GetFirstGuid(Guid documentId)
        {
            MailOutDataSet dataSet = new MailOutDataSet();
            Guid result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.SelectCommand = adapter.SelectDocumentCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aJr(), RecordHelper.ToDbValue(documentId));
                adapter.DataAdapter.Fill(dataSet);
                result = ((dataSet.MailOutTable.RowCount != 0) ? dataSet.MailOutTable[0].Id : Guid.Empty);
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alm(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Returns one more than the scalar that SelectMailByIdCommand gives for the procedure. For
        /// example, a stored value of 7 yields 8.
        /// </summary>
        public static long NextSequenceNumber(Guid procedureId)
        {
            long result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.SelectMailByIdCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                object value = adapter.SelectMailByIdCommand.ExecuteScalar();
                try
                {
                    // A DBNull scalar, meaning no existing value, starts the sequence at 1.
                    if (Information.IsDBNull(value))
                    {
                        result = 1L;
                        return result;
                    }

                    // A null scalar also lands on 1, either through Conversions.ToLong returning 0
                    // or through the catch block below.
                    result = Conversions.ToLong(value) + 1L;
                    return result;
                }
                catch (Exception)
                {
                    // Any conversion failure also gives 1 rather than an error, so an unreadable
                    // stored value restarts the sequence at 1.
                    result = 1L;
                    return result;
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBz(), ex);
                throw error;
            }
        }

        /// <summary>
        /// Loads a procedure's rows with an optional extra SQL condition and its parameters. When
        /// countRows is true it also fills each row's Attempts count.
        /// </summary>
        public static MailOutDataSet LoadWithParameters(Guid procedureId, bool countRows, string condition, ArrayList parameters)
        {
            MailRegistryAdapter adapter = null;
            MailOutDataSet result;
            try
            {
                adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                // The parameters list is read only when a condition is given. With an empty
                // condition the list is ignored and may be null.
                if (!string.IsNullOrEmpty(condition))
                {
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        adapter.DataAdapter.SelectCommand.Parameters.Add(parameter);
                    }

                    // Every StringTable.uN() occurrence in the condition is replaced by
                    // StringTable.un() before the condition is appended to the command text as is.
                    condition = condition.Replace(StringTable.uN(), StringTable.un());
                    adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText + condition;
                }

                adapter.DataAdapter.Fill(dataSet);
                if (countRows)
                {
                    FillRowCounts(dataSet);
                }

                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alA(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Sets Attempts on each row to the number of rows in the full table (from LoadAll) that
        /// match a filter built from that row's Id. This method has no wrapper, so LoadAll's
        /// DataAccessException reaches the caller directly.
        /// </summary>
        public static void FillRowCounts(MailOutDataSet dataSet)
        {
            // The full table is loaded once per call and searched in memory for each row. For
            // example, if three loaded rows match an Id, that row's Attempts becomes 3.
            MailOutDataSet all = LoadAll(null);
            foreach (MailOutDataSet.MailOutRow row in dataSet.MailOutTable.Rows)
            {
                MailOutDataSet.MailOutDataTable table = all.MailOutTable;
                string format = StringTable.alN();
                Guid id = row.Id;
                // Writing Attempts marks the row Modified, so a later update call would send these
                // counts as well.
                row.Attempts = table.Select(string.Format(format, id.ToString())).Length;
            }
        }

        /// <summary>
        /// Returns the highest global counter found in the Subject of the procedure's rows, or 0
        /// when there are none. FormatNumber adds one to get the next global number.
        /// </summary>
        public static long GetMaxMatchedNumber(Guid procedureId)
        {
            long result;
            try
            {
                // Uses the fixed StringTable.ao() filter with flag false, and keeps only the
                // Subject of each row.
                List<string> list = LoadByGuidAndFilter(procedureId, StringTable.ao(), false).MailOutTable.Select(new Func<MailOutDataSet.MailOutRow, string>(i => i.Subject))
                    .ToList<string>();
                // The early return is needed because Enumerable.Max throws on an empty sequence.
                // ExtractNumbers returns exactly one number per subject.
                if (list.Count == 0)
                {
                    result = 0L;
                    return result;
                }

                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];
                // Numbers are cut out using the procedure's TextValue12 template, with
                // StringTable.aaW() as the counter token; that is the same token FormatNumber
                // fills with the global number.
                result = ExtractNumbers(list.ToArray(), procedure.TextValue12, StringTable.aaW()).Max();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aln(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Returns the highest yearly counter among rows from the given timestamp's year onward, or
        /// 0 when there are none. It works the same way as GetMaxMatchedNumber, except for the date
        /// bound and the token.
        /// </summary>
        public static long GetYearlyMaxNumber(Guid procedureId, ITimestamped timestamp)
        {
            long result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                DateTime dateTime = timestamp.GetTimestamp();
                // The bound is midnight on January 1 of the timestamp's year, so rows from any
                // earlier year are outside the query.
                DateTime yearStart = new DateTime(dateTime.Year, 1, 1);
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                IDbCommand command;
                command = adapter.DataAdapter.SelectCommand;
                // StringTable.alO() is appended to the base select, and it is bound to the year
                // start under StringTable.aax().
                command.CommandText = command.CommandText + StringTable.alO();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aax(), RecordHelper.ToDbValue(yearStart));
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.Fill(dataSet);
                List<string> list = dataSet.MailOutTable.Select(new Func<MailOutDataSet.MailOutRow, string>(i => i.Subject)).ToList<string>();
                if (list.Count == 0)
                {
                    result = 0L;
                    return result;
                }

                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];
                // The token here is StringTable.aaY(), the one FormatNumber fills with the yearly
                // number.
                result = ExtractNumbers(list.ToArray(), procedure.TextValue12, StringTable.aaY()).Max();
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alo(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Fills a numbering template. It replaces the short year, the full year, the global
        /// counter (max plus one) and the yearly counter (max plus one) in that order. Each Replace
        /// works on the output of the previous one.
        /// </summary>
        private static string FormatNumber(Guid procedureId, string template, ITimestamped timestamp = null)
        {
            string result;
            try
            {
                if (timestamp == null)
                {
                    // With no timestamp given, a TimestampSource supplies it, and that same object
                    // drives both the yearly query and the year text.
                    timestamp = new TimestampSource();
                }

                // Each of the two max lookups loads the procedure and queries its rows separately,
                // so there are two round trips per call.
                long globalNumber = GetMaxMatchedNumber(procedureId);
                long yearNumber = GetYearlyMaxNumber(procedureId, timestamp);
                string year = timestamp.GetTimestamp().Year.ToString();
                // The short year is the characters at positions 2 and 3 of the year text, which
                // requires a four-digit year. If the highest stored global counter is 41, the
                // global token becomes 42.
                result = template.Replace(StringTable.aaZ(), year.Substring(2, 2))
                    .Replace(StringTable.aBA(), year)
                    .Replace(StringTable.aaW(), checked(globalNumber + 1L).ToString())
                    .Replace(StringTable.aaY(), checked(yearNumber + 1L).ToString());
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alP(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Gives a new number for a procedure. If the procedure has no TextValue12 template, the
        /// result is the plain sequence number; otherwise it is the formatted template.
        /// </summary>
        public static string GenerateNumber(Guid procedureId, ITimestamped timestamp = null)
        {
            string result;
            try
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];
                // The IsColumn26Null check runs first, and the || short-circuits, so TextValue12
                // is trimmed only when that check is false. A template made only of whitespace
                // counts as absent.
                result = (procedure.IsColumn26Null() || string.IsNullOrEmpty(procedure.TextValue12.Trim()))
                    ? Conversions.ToString(NextSequenceNumber(procedureId))
                    : FormatNumber(procedureId, procedure.TextValue12, timestamp);
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.aBz(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Turns each string into a number, keeping the input order. Without a template the whole
        /// string is parsed; with one, the text matched around the token is deleted first and the
        /// rest is parsed.
        /// </summary>
        private static int[] ExtractNumbers(string[] values, string template, string token)
        {
            List<int> list = new List<int>();
            int number = 0;
            if (string.IsNullOrEmpty(template))
            {
                for (int index = 0; index < values.Length; index = checked(index + 1))
                {
                    // TryParse sets number to 0 on failure, so text that is not a number, or is
                    // larger than int can hold, counts as 0. For example, "12", "x", "7" gives 12,
                    // 0, 7.
                    int.TryParse(values[index], out number);
                    list.Add(number);
                }
            }
            else
            {
                // StringTable.MU() is replaced by StringTable.nw() before splitting, so the
                // patterns are built from the rewritten template.
                template = template.Replace(StringTable.MU(), StringTable.nw());
                // The split limit of 2 yields the text before the first token and, if the token
                // appears, everything after it. With no token the single element is the whole
                // template.
                List<Regex> patterns =
                    BuildPatterns(Strings.Split(template, token, 2, CompareMethod.Binary));
                foreach (var value in values)
                {
                    string text = value;
                    if (!string.IsNullOrEmpty(template))
                    {
                        // BuildPatterns always returns two regexes, so both indexes exist. Every
                        // match of each pattern is removed, and whatever is left must be a bare
                        // integer to count as more than 0.
                        text = patterns[0].Replace(value, string.Empty);
                        text = patterns[1].Replace(text, string.Empty);
                    }

                    int.TryParse(text, out number);
                    list.Add(number);
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Builds exactly two regexes in every branch. The first is applied to the raw value and
        /// the second to what is left after the first has been removed.
        /// </summary>
        private static List<Regex> BuildPatterns(string[] parts)
        {
            List<Regex> list = new List<Regex>();
            string prefix = ToPattern(parts[0]);
            List<Regex> result;
            // With one part, the template has no token after the split. Which regex takes the
            // escaped prefix then depends on whether the StringTable.nv() pattern matches that
            // prefix text.
            if (parts.Length == 1)
            {
                Regex regex = new Regex(StringTable.nv());
                // A match of length 0 counts as no match, so only a real match sends the prefix
                // into the first pattern.
                if (regex.Match(prefix).Length > 0)
                {
                    list.Add(new Regex(StringTable.nv() + prefix));
                    list.Add(new Regex(StringTable.nW()));
                }
                else
                {
                    list.Add(regex);
                    list.Add(new Regex(prefix + StringTable.nW()));
                }

                result = list;
            }
            else
            {
                // With two parts, the text before the token goes into the first pattern and the
                // text after it into the second, so both sides of the counter are removed.
                string suffix = ToPattern(parts[1]);
                list.Add(new Regex(StringTable.nv() + prefix));
                list.Add(new Regex(suffix + StringTable.nW()));
                result = list;
            }

            return result;
        }

        /// <summary>
        /// Replaces the template's year and counter tokens with regex fragments from StringTable;
        /// both counter tokens map to the same fragment. An empty part is returned unchanged.
        /// </summary>
        private static string ToPattern(string text)
        {
            string result;
            if (text.Length > 0)
            {
                // The short-year token is replaced before the full-year token, the same order
                // FormatNumber uses when filling a template.
                result = text.Replace(StringTable.aaZ(), StringTable.aaz()).Replace(StringTable.aBA(), StringTable.aBa())
                    .Replace(StringTable.aaW(), StringTable.TR()).Replace(StringTable.aaY(), StringTable.TR());
            }
            else
            {
                result = text;
            }

            return result;
        }

        /// <summary>
        /// Uses SelectMailStatusCommand, binding the procedure and the two dates under
        /// StringTable.VS() and StringTable.Vs().
        /// </summary>
        public static MailOutDataSet LoadByCreatedBetween(Guid procedureId, DateTime from, DateTime to)
        {
            MailOutDataSet result;
            try
            {
                MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                MailOutDataSet dataSet = new MailOutDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectMailStatusCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VS(), RecordHelper.ToDbValue(from));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.Vs(), RecordHelper.ToDbValue(to));
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alp(), ex);
                throw error;
            }

            return result;
        }

        /// <summary>
        /// Sends all pending inserts, updates and deletes of the table in one transaction. It opens
        /// its own transaction unless the caller supplies one.
        /// </summary>
        public static void SaveAllChanges(MailOutDataSet dataSet, IDbTransaction transaction = null)
        {
            // Built outside the try block, so a failure in the adapter constructor is not wrapped
            // or rolled back.
            MailRegistryAdapter adapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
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

                // All three commands must share the transaction, since each kind of change below
                // goes through a different command.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                // Added rows go first, then Modified, then Deleted. Each GetChanges call builds a
                // new copy, so the null check and the update work on separate copies, and the
                // original row states are not touched.
                if (dataSet.MailOutTable.GetChanges(DataRowState.Added) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.MailOutTable.GetChanges(DataRowState.Added));
                }

                if (dataSet.MailOutTable.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.MailOutTable.GetChanges(DataRowState.Modified));
                }

                if (dataSet.MailOutTable.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.MailOutTable.GetChanges(DataRowState.Deleted));
                }

                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                DataAccessException error = new DataAccessException(StringTable.alQ(), ex);
                // Only a transaction opened here is rolled back, and only if one exists; a
                // caller's transaction is left as it is.
                if (transaction == null)
                {
                    IDbTransaction current;
                    if ((current = adapter.Transaction) != null)
                    {
                        current.Rollback();
                    }
                }

                throw error;
            }
        }
    }
}
