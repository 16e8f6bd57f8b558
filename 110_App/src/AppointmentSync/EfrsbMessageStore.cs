/*
 * Stores and reads message records for a debtor through ExchangeCommandAdapter commands on the
 * single connection held by DbConnectionManager, and turns stored XML bodies into TradeInfo or
 * MeetingInfo. Writes begin a ReadCommitted transaction on that connection, stage rows in an
 * EfrsbMessageDataSet through AddMessageRow, push them with the adapter's insert command, then
 * commit once, or roll back and rethrow. Reads fill the same dataset type and copy each row into a
 * FedresursMessageRecord. LoadTradeInfo and LoadMeetingInfo fetch one row via LoadMessageDataSet
 * and check its message type. They then pass the body to the parse methods, which load it with
 * LoadXml, read values with GetNodeXml and convert dates with TryParseEventDate and
 * TryParsePublishDate.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Efrsb;

namespace AppointmentSync
{
    /// <summary>
    /// Exposed to COM; every member is static and the class holds no state of its own, so each call
    /// builds a fresh adapter and dataset and shares only the connection from DbConnectionManager.
    /// </summary>
    [ComVisible(true)]
    public class EfrsbMessageStore
    {
        /// <summary>
        /// Получает количество сообщений по должнику с <paramref name="debtorId"/>
        /// </summary>
        /// <param name="debtorId">Id должника</param>
        /// <returns>Количество сообщений</returns>
        public static int GetMessageCount(Guid debtorId)
        {
            try
            {
                // No transaction is attached here, so the count runs outside any transaction a
                // caller may have open.
                global::App.Data2.ExchangeCommandAdapter adapter = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                // The debtor id goes through ToDbValue as the parameter named by LocalText680; the
                // same name is used for the debtor filter in LoadMessages and
                // SetMessageFlagInTransaction.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectProcedureCommand, global::App.Resources.StringTable.LocalText680(), global::App.Data4.RecordHelper.ToDbValue(debtorId));
                object result = adapter.SelectProcedureCommand.ExecuteScalar();

                // A DBNull result yields 0; a null result, when the procedure returns no rows,
                // also ends as 0 because Conversions.ToInteger maps Nothing to 0.
                if (!Information.IsDBNull(result))
                {
                    return Conversions.ToInteger(result);
                }

                return 0;
            }
            catch (Exception ex)
            {
                // SetProjectError records the exception in the Visual Basic Err object before it
                // is wrapped; every catch block in this class does the same.
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // The original exception is kept as the inner exception of the
                // DataAccessException.
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.CountMessagesError(), exception);
            }
        }

        /// <summary>
        /// Сохраняет сообщение по должнику с идентификатором <paramref name="debtorId"/> в базе данных.
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="message">Сообщение</param>
        public static void SaveMessage(Guid debtorId, FedresursMessageRecord message)
        {
            global::App.Data2.ExchangeCommandAdapter lk = null;
            try
            {
                lk = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::DataSync.EfrsbMessageDataSet to = new global::DataSync.EfrsbMessageDataSet();
                // Begun before the row is staged so that the insert below runs inside it; the
                // adapter's Transaction property, set to this object, is what is later committed
                // or rolled back.
                var trans = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                lk.Transaction = trans;
                AddMessageRow(to, debtorId, message);

                // The insert command has to be enlisted in the transaction explicitly;
                // DataAdapter.Update then runs InsertCommand for each row that AddMessageRow left
                // in Added state.
                lk.InsertDebtCommand.Transaction = trans;
                lk.DataAdapter.InsertCommand = lk.InsertDebtCommand;
                lk.DataAdapter.Update(to);
                lk.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // Connection becomes null once a transaction has been committed or rolled back, so
                // this check keeps Rollback from running on a finished transaction.
                if (lk.Transaction != null && lk.Transaction.Connection != null)
                {
                    lk.Transaction.Rollback();
                }
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SaveMessageError(), exception);
            }
        }

        /// <summary>
        /// Сохраняет список сообщений по должнику в одной транзакции.
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="messages">Список сообщений</param>
        public static void SaveMessages(Guid debtorId, IEnumerable<FedresursMessageRecord> messages)
        {
            global::App.Data2.ExchangeCommandAdapter ln = null;
            try
            {
                ln = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::DataSync.EfrsbMessageDataSet tlb = new global::DataSync.EfrsbMessageDataSet();
                var trans = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ln.Transaction = trans;

                // All rows are staged in memory before any database write, so either every message
                // is inserted under the single commit or none is; for example three records give
                // three Added rows and three inserts in one transaction. An empty sequence adds no
                // rows and commits a transaction that wrote nothing.
                foreach (var mess in messages)
                {
                    AddMessageRow(tlb, debtorId, mess);
                }

                ln.InsertDebtCommand.Transaction = trans;
                ln.DataAdapter.InsertCommand = ln.InsertDebtCommand;
                ln.DataAdapter.Update(tlb);
                ln.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // Same guard as in SaveMessage; a failure on any row rolls back the rows already
                // inserted in this call.
                if (ln.Transaction != null && ln.Transaction.Connection != null)
                {
                    ln.Transaction.Rollback();
                }
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SaveMessageError(), exception);
            }
        }

        /// <summary>
        /// Выполняет запись одного сообщение <paramref name="message"/> по должнику <paramref name="debtorId"/>
        /// в набор данных. Используется, когда требуется записать несколько сообщений,
        /// чтобы транзакция была открыта для всех сразу
        /// </summary>
        /// <param name="dataSet">Набор данных для записи</param>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="message">Сообщение для записи</param>
        private static void AddMessageRow(global::DataSync.EfrsbMessageDataSet dataSet, Guid debtorId, FedresursMessageRecord message)
        {
            // NewMessagesRow gives a detached row; it enters the Messages table, in Added state,
            // only at AddMessagesRow. Six fields are copied from the record, and MessageId is not
            // assigned here.
            global::DataSync.EfrsbMessageDataSet.EfrsbMessageRow row = dataSet.Messages.NewMessagesRow();
            row.DebtorId = debtorId;
            row.Revision = message.Revision;
            row.Body = message.Body;
            row.MessageNumber = message.MessageNumber;
            row.MessageType = message.MessageType;
            row.PublishDate = message.PublishDate;
            dataSet.Messages.AddMessagesRow(row);
        }

        public static List<FedresursMessageRecord> LoadMessages(Guid debtorId)
        {
            global::App.Data2.ExchangeCommandAdapter adapter = null;
            List<FedresursMessageRecord> list = new List<FedresursMessageRecord>();

            try
            {
                adapter = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::DataSync.EfrsbMessageDataSet tlb = new global::DataSync.EfrsbMessageDataSet();
                // The debtor id filter is attached to SelectDebtCommand, which then becomes the
                // data adapter's select command for Fill.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectDebtCommand, global::App.Resources.StringTable.LocalText680(), global::App.Data4.RecordHelper.ToDbValue(debtorId));
                adapter.DataAdapter.SelectCommand = adapter.SelectDebtCommand;
                adapter.DataAdapter.Fill(tlb);

                // Each filled row becomes a new record, including MessageId, which the save path
                // never writes; no matching rows gives an empty list, not null.
                foreach (global::DataSync.EfrsbMessageDataSet.EfrsbMessageRow tm in tlb.Messages)
                {
                    FedresursMessageRecord fedresursMessageRecord = new FedresursMessageRecord();
                    fedresursMessageRecord.DebtorId = tm.DebtorId;
                    fedresursMessageRecord.Body = tm.Body;
                    fedresursMessageRecord.MessageId = tm.MessageId;
                    fedresursMessageRecord.PublishDate = tm.PublishDate;
                    fedresursMessageRecord.MessageNumber = tm.MessageNumber;
                    fedresursMessageRecord.MessageType = tm.MessageType;
                    fedresursMessageRecord.Revision = tm.Revision;
                    list.Add(fedresursMessageRecord);
                }

                return list;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // Failure surfaces as a plain Exception carrying the localized message, so callers
                // that catch only DataAccessException will not catch it.
                throw new Exception(global::App.Resources.StringTable.LoadMessagesError());
            }
        }

        public static List<FedresursMessageRecord> LoadMessagesByFilter(Guid debtorId, string filter)
        {
            List<FedresursMessageRecord> list = new List<FedresursMessageRecord>();

            try
            {
                var _model = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::DataSync.EfrsbMessageDataSet tlb = new global::DataSync.EfrsbMessageDataSet();
                // The adapter builds the command from the debtor id and the filter string as
                // given; the filter is not checked or changed here.
                IDbCommand command = _model.CreateExchangeCommand(debtorId, filter);
                _model.DataAdapter.SelectCommand = command;
                _model.DataAdapter.Fill(tlb);

                // The row-to-record copying matches LoadMessages field for field, so a change to
                // one mapping needs the same change in the other.
                foreach (global::DataSync.EfrsbMessageDataSet.EfrsbMessageRow tm in tlb.Messages)
                {
                    FedresursMessageRecord fedresursMessageRecord = new FedresursMessageRecord();
                    fedresursMessageRecord.DebtorId = tm.DebtorId;
                    fedresursMessageRecord.Body = tm.Body;
                    fedresursMessageRecord.MessageId = tm.MessageId;
                    fedresursMessageRecord.PublishDate = tm.PublishDate;
                    fedresursMessageRecord.MessageNumber = tm.MessageNumber;
                    fedresursMessageRecord.MessageType = tm.MessageType;
                    fedresursMessageRecord.Revision = tm.Revision;
                    list.Add(fedresursMessageRecord);
                }

                return list;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new Exception(global::App.Resources.StringTable.LoadFilteredMessagesError());
            }
        }

        public static void DeleteMessage(int messageId)
        {
            global::App.Data2.ExchangeCommandAdapter cc = null;

            try
            {
                cc = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                var trans = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                cc.Transaction = trans;

                // The message id is passed through ToDbValue as MessageIdParameter. The
                // affected-row count from ExecuteNonQuery is ignored, so deleting an id that does
                // not exist still commits without error.
                global::App.Data4.DbAdapterHelper.AddValueParameter(cc.DeleteDebtCommand, global::App.Resources.StringTable.MessageIdParameter(), global::App.Data4.RecordHelper.ToDbValue(messageId));
                cc.DeleteDebtCommand.Transaction = trans;
                cc.DeleteDebtCommand.ExecuteNonQuery();
                cc.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                if (cc.Transaction != null && cc.Transaction.Connection != null)
                {
                    cc.Transaction.Rollback();
                }
                // Unlike the save methods, the wrapper here is a plain Exception, though the
                // original is kept as its inner exception.
                throw new Exception(global::App.Resources.StringTable.DeleteMessageError(), exception);
            }
        }

        public static void SetMessageFlag(Guid debtorId, bool flag)
        {
            IDbTransaction tra = null;

            try
            {
                // This method owns the transaction: SetMessageFlagInTransaction does the update
                // inside it, and only this method commits or rolls back.
                tra = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                SetMessageFlagInTransaction(debtorId, flag, tra);
                tra.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // tra stays null only when BeginTransaction itself failed, in which case there is
                // nothing to roll back.
                if (tra != null)
                {
                    tra.Rollback();
                }
                // A failure inside SetMessageFlagInTransaction arrives already wrapped as
                // DataAccessException, so it ends up wrapped twice with the same message.
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SetMessageFlagError(), exception);
            }
        }

        /// <summary>
        /// Lets a caller fold the flag update into its own transaction; it neither commits nor
        /// rolls back, so the caller must do one or the other, as SetMessageFlag does.
        /// </summary>
        public static void SetMessageFlagInTransaction(Guid debtorId, bool flag, IDbTransaction tra)
        {
            try
            {
                global::App.Data2.ExchangeCommandAdapter csa = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                csa.CountDebtsCommand.Transaction = tra;
                // The flag is added first, then the debtor id; both are passed as raw values
                // rather than through ToDbValue.
                global::App.Data4.DbAdapterHelper.AddValueParameter(csa.CountDebtsCommand, global::App.Resources.StringTable.FlagParameter(), flag);
                global::App.Data4.DbAdapterHelper.AddValueParameter(csa.CountDebtsCommand, global::App.Resources.StringTable.LocalText680(), debtorId);
                csa.CountDebtsCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SetMessageFlagError(), exception);
            }
        }

        public static global::DataSync.EfrsbMessageDataSet LoadMessageDataSet(int messageId, IDbTransaction tra = null)
        {
            try
            {
                global::App.Data2.ExchangeCommandAdapter dd = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::DataSync.EfrsbMessageDataSet tlb = new global::DataSync.EfrsbMessageDataSet();
                // The select command comes from the AdapterBase view of the adapter; the message
                // id is then added to it as MessageIdParameter.
                dd.DataAdapter.SelectCommand = ((global::DataSync.AdapterBase)dd).SelectCommand;

                // Without a transaction the read runs on its own. LoadTradeInfo and
                // LoadMeetingInfo pass their optional tra through, so a caller can read rows
                // written earlier in its still-open transaction.
                if (tra != null)
                {
                    dd.DataAdapter.SelectCommand.Transaction = tra;
                }

                global::App.Data4.DbAdapterHelper.AddValueParameter(dd.DataAdapter.SelectCommand, global::App.Resources.StringTable.MessageIdParameter(), messageId);
                dd.DataAdapter.Fill(tlb);
                // An id with no row yields an empty dataset rather than an exception.
                return tlb;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadMessageError(), exception);
            }
        }

        /// <summary>
        /// Получает соответствие идентификаторов и числовых кодов.
        /// </summary>
        /// <returns>Словарь, где ключом является идентификатор</returns>
        public static Dictionary<Guid, int> LoadIdIndexMap()
        {
            Dictionary<Guid, int> items = new Dictionary<Guid, int>();

            try
            {
                global::App.Data2.ExchangeCommandAdapter ee = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);

                // Both the command and the reader are disposed as soon as the loop ends.
                using (IDbCommand команда = ee.SelectByGuidCommand)
                {
                    using (IDataReader d = команда.ExecuteReader())
                    {
                        while (d.Read())
                        {
                            // Column 0 is read as a Guid and column 1 as an Int32; rows with
                            // DBNull in either column are skipped.
                            if (!d.IsDBNull(0) && !d.IsDBNull(1))
                            {
                                // A repeated Guid makes Dictionary.Add throw ArgumentException,
                                // which the catch turns into DataAccessException, so the whole map
                                // is lost rather than the first value being kept.
                                items.Add(d.GetGuid(0), d.GetInt32(1));
                            }
                        }
                    }
                }

                return items;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadIdIndexMapError(), exception);
            }
        }

        public static TradeInfo LoadTradeInfo(int messageId, IDbTransaction tra = null)
        {
            global::DataSync.EfrsbMessageDataSet tlb = LoadMessageDataSet(messageId, tra);

            // Only the first row is considered. A null type or body is read as an empty string
            // through the IsNull checks, which keeps the typed row accessors from throwing on
            // DBNull.
            if (tlb.Messages.Count > 0)
            {
                global::DataSync.EfrsbMessageDataSet.EfrsbMessageRow tm = tlb.Messages[0];
                string str = string.Empty;
                string body = string.Empty;

                if (!tm.IsMessageTypeNull())
                {
                    str = tm.MessageType;
                }

                if (!tm.IsBodyNull())
                {
                    body = tm.Body;
                }

                // The type must equal TradeMessageType exactly, case-sensitively; any other type,
                // or no row at all, returns null.
                if (Operators.CompareString(str, global::App.Resources.StringTable.TradeMessageType(), false) == 0)
                {
                    return ParseTradeInfo(body);
                }
            }

            return null;
        }

        public static TradeInfo ParseTradeInfo(string body)
        {
            TradeInfo info = new TradeInfo();
            // LoadXml throws on a body that is not well-formed XML, including the empty body used
            // in place of a null one; nothing in this method catches that.
            XmlDocument document = LoadXml(body);
            string str1 = GetNodeXml(document, global::App.Resources.StringTable.MessageGuidXPath());
            string text = string.Empty;

            // The link is built only when the message GUID node has content: EfrsbUrlFormat filled
            // with SignerName from the current AppConfig and that GUID. Otherwise EfrsbUrl stays
            // empty.
            if (!string.IsNullOrEmpty(str1))
            {
                text = string.Format(global::App.Resources.StringTable.EfrsbUrlFormat(), global::AmaCore.AppConfig.Current().SignerName, str1);
            }

            string str2 = GetNodeXml(document, global::App.Resources.StringTable.TradeDateXPath());
            DateTime dateTime = DateTime.MinValue;
            // The parsers' return values are ignored; on failure each leaves its DateTime at
            // DateTime.MinValue, which is what lands in TradeDate or EfrsbPublishDate.
            TryParseEventDate(str2, ref dateTime);

            string str3 = GetNodeXml(document, global::App.Resources.StringTable.PublishDateXPath());
            DateTime dateTime2 = DateTime.MinValue;
            TryParsePublishDate(str3, ref dateTime2);

            string str5 = GetNodeXml(document, global::App.Resources.StringTable.TradeTypeXPath());

            // Maps six trade type codes to display names by exact, case-sensitive comparison; any
            // other code, including a missing node, leaves TradeType empty.
            if (Operators.CompareString(str5, global::App.Resources.StringTable.TradeTypeCode1(), false) == 0)
            {
                str5 = global::App.Resources.StringTable.TradeTypeName1();
            }
            else if (Operators.CompareString(str5, global::App.Resources.StringTable.TradeTypeCode2(), false) == 0)
            {
                str5 = global::App.Resources.StringTable.TradeTypeName2();
            }
            else if (Operators.CompareString(str5, global::App.Resources.StringTable.TradeTypeCode3(), false) == 0)
            {
                str5 = global::App.Resources.StringTable.TradeTypeName3();
            }
            else if (Operators.CompareString(str5, global::App.Resources.StringTable.TradeTypeCode4(), false) == 0)
            {
                str5 = global::App.Resources.StringTable.TradeTypeName4();
            }
            else if (Operators.CompareString(str5, global::App.Resources.StringTable.TradeTypeCode5(), false) == 0)
            {
                str5 = global::App.Resources.StringTable.TradeTypeName5();
            }
            else if (Operators.CompareString(str5, global::App.Resources.StringTable.TradeTypeCode6(), false) == 0)
            {
                str5 = global::App.Resources.StringTable.TradeTypeName6();
            }
            else
            {
                str5 = string.Empty;
            }

            info.EfrsbUrl = text;
            info.TradeDate = dateTime;
            info.TradeSite = GetNodeXml(document, global::App.Resources.StringTable.TradeSiteXPath());
            info.EfrsbPublishDate = dateTime2;
            info.TradeType = str5;
            info.MessageNumber = GetNodeXml(document, global::App.Resources.StringTable.MessageNumberXPath());
            return info;
        }

        public static MeetingInfo LoadMeetingInfo(int messageId, IDbTransaction tra = null)
        {
            global::DataSync.EfrsbMessageDataSet tlb = LoadMessageDataSet(messageId, tra);

            if (tlb.Messages.Count > 0)
            {
                global::DataSync.EfrsbMessageDataSet.EfrsbMessageRow tm = tlb.Messages[0];
                string str = string.Empty;
                string body = string.Empty;

                if (!tm.IsMessageTypeNull())
                {
                    str = tm.MessageType;
                }

                if (!tm.IsBodyNull())
                {
                    body = tm.Body;
                }

                // A row counts as a meeting when its type equals one of the four meeting types.
                // ParseMeetingInfo can still return null if the body holds none of the known
                // meeting nodes.
                if (new string[4] {
                        global::App.Resources.StringTable.MeetingMessageType1(),
                        global::App.Resources.StringTable.MeetingMessageType2(),
                        global::App.Resources.StringTable.MeetingMessageType3(),
                        global::App.Resources.StringTable.MeetingMessageType4()
                    }.Contains(str))
                {
                    return ParseMeetingInfo(body);
                }
            }

            return null;
        }

        public static MeetingInfo ParseMeetingInfo(string body)
        {
            MeetingInfo info = new MeetingInfo();
            XmlDocument document = LoadXml(body);
            // The meeting kind is decided first; when no meeting node matches, the method returns
            // null before reading anything else.
            MeetingType meeting = GetMeetingType(document);

            if (meeting == MeetingType.None)
            {
                return null;
            }

            string str1 = GetNodeXml(document, global::App.Resources.StringTable.MessageGuidXPath());
            string text = string.Empty;

            if (!string.IsNullOrEmpty(str1))
            {
                text = string.Format(global::App.Resources.StringTable.EfrsbUrlFormat(), global::AmaCore.AppConfig.Current().SignerName, str1);
            }

            switch (meeting)
            {
                case MeetingType.Creditor:
                    // The form text is lowercased with the current culture and compared exactly
                    // with the absent-form value for that kind. Only Creditor and Worker meetings
                    // can be marked absent; Committee and ParticipantsBuilding meetings never are.
                    if (Operators.CompareString(GetNodeXml(document, global::App.Resources.StringTable.MeetingFormXPath()).ToLower(), global::App.Resources.StringTable.CreditorAbsentForm(), false) == 0)
                        info.IsAbsentForm = true;
                    break;
                case MeetingType.Worker:
                    if (Operators.CompareString(GetNodeXml(document, global::App.Resources.StringTable.MeetingFormXPath()).ToLower(), global::App.Resources.StringTable.WorkerAbsentForm(), false) == 0)
                        info.IsAbsentForm = true;
                    break;
            }

            string str4 = GetNodeXml(document, global::App.Resources.StringTable.MeetingSiteXPath());
            string text2 = string.Empty;
            // Date and time come from separate nodes and are joined: a filled date node plus a
            // filled time node give the date text followed by the time formatted through
            // MeetingTimeFormat.
            text2 = GetNodeXml(document, global::App.Resources.StringTable.MeetingDateXPath());
            string str6 = GetNodeXml(document, global::App.Resources.StringTable.MeetingTimeXPath());

            if (!string.IsNullOrEmpty(str6))
            {
                text2 = text2 + string.Format(global::App.Resources.StringTable.MeetingTimeFormat(), str6);
            }

            // The fallbacks apply only while the joined text is empty. A time node without a date
            // node therefore yields only the formatted time, and the alternative XPaths are not
            // tried.
            if (string.IsNullOrEmpty(text2))
            {
                text2 = GetNodeXml(document, global::App.Resources.StringTable.MeetingDateAltXPath());
            }

            // Worker meetings get one more fallback location for the date.
            if (string.IsNullOrEmpty(text2) && meeting == MeetingType.Worker)
            {
                text2 = GetNodeXml(document, global::App.Resources.StringTable.WorkerMeetingDateXPath());
            }

            string str9 = GetNodeXml(document, global::App.Resources.StringTable.PublishDateXPath());
            DateTime dateTime = DateTime.MinValue;
            TryParsePublishDate(str9, ref dateTime);
            info.EfrsbUrl = text;

            // MeetingDate is assigned only when the text parses; otherwise it keeps its
            // MeetingInfo default.
            if (!string.IsNullOrEmpty(text2))
            {
                DateTime dateTime2 = DateTime.MinValue;

                if (TryParseEventDate(text2, ref dateTime2))
                {
                    // For absent-form meetings the time of day is dropped and the date is marked
                    // as UTC without conversion; a parsed 5 March 14:30 becomes 5 March 00:00 with
                    // Kind Utc.
                    if (info.IsAbsentForm)
                    {
                        dateTime2 = new DateTime(dateTime2.Year, dateTime2.Month, dateTime2.Day);
                        dateTime2 = DateTime.SpecifyKind(dateTime2, DateTimeKind.Utc);
                    }

                    info.MeetingDate = dateTime2;
                }
            }

            info.MeetingSite = str4;
            info.MessageNumber = GetNodeXml(document, global::App.Resources.StringTable.MessageNumberXPath());
            info.Type = meeting;
            info.EfrsbPublishDate = dateTime;
            return info;
        }

        private static MeetingType GetMeetingType(XmlDocument document)
        {
            // The checks run in a fixed order, Creditor, Committee, Worker, then
            // ParticipantsBuilding, so a body with nodes for several kinds takes the first match.
            // A node whose inner XML is empty counts as absent.
            if (!string.IsNullOrEmpty(GetNodeXml(document, global::App.Resources.StringTable.CreditorMeetingXPath())))
            {
                return MeetingType.Creditor;
            }
            else if (!string.IsNullOrEmpty(GetNodeXml(document, global::App.Resources.StringTable.CommitteeMeetingXPath())))
            {
                return MeetingType.Committee;
            }
            else if (!string.IsNullOrEmpty(GetNodeXml(document, global::App.Resources.StringTable.WorkerMeetingXPath())))
            {
                return MeetingType.Worker;
            }
            else if (!string.IsNullOrEmpty(GetNodeXml(document, global::App.Resources.StringTable.BuildingParticipantsMeetingXPath())))
            {
                return MeetingType.ParticipantsBuilding;
            }

            return MeetingType.None;
        }

        private static XmlDocument LoadXml(string xmlText, System.Text.Encoding encoding = null)
        {
            if (encoding == null)
            {
                encoding = System.Text.Encoding.UTF8;
            }

            // Every match of XmlNamespacePattern is removed before parsing; the XPaths in this
            // class are evaluated against the text left after that removal.
            string oldValue = System.Text.RegularExpressions.Regex.Replace(xmlText, global::App.Resources.StringTable.XmlNamespacePattern(), string.Empty);
            // The text is encoded with UTF-8 unless another encoding is passed; no caller in this
            // class passes one.
            System.IO.MemoryStream memoryStream = new System.IO.MemoryStream(encoding.GetBytes(oldValue));

            using (memoryStream)
            {
                XmlDocument xml = new XmlDocument();
                // With XmlResolver set to null, XmlDocument does not resolve external resources
                // such as an external DTD or entities that the body references.
                xml.XmlResolver = null;
                xml.Load(memoryStream);
                return xml;
            }
        }

        private static string GetNodeXml(XmlDocument document, string xpath)
        {
            // Returns the InnerXml of the first matching node, so child markup and escaped
            // characters such as &amp; stay as written. No match gives an empty string, never
            // null.
            XmlNodeList z = document.SelectNodes(xpath);
            string xml;

            if (z.Count > 0)
            {
                xml = z[0].InnerXml;
            }
            else
            {
                xml = string.Empty;
            }

            return xml;
        }

        private static bool TryParsePublishDate(string value, ref DateTime result)
        {
            System.IFormatProvider provider = System.Globalization.CultureInfo.InvariantCulture;
            System.Globalization.DateTimeStyles styles = System.Globalization.DateTimeStyles.None;
            string str1 = global::App.Resources.StringTable.LocalText510();
            DateTime dateTime = DateTime.MinValue;

            // The whole value must match the LocalText510 format exactly under the invariant
            // culture. A match is returned with Kind set to Utc and the clock value unchanged; a
            // mismatch sets result to MinValue and returns false.
            if (System.DateTime.TryParseExact(value, str1, provider, styles, out dateTime))
            {
                result = dateTime;
                result = DateTime.SpecifyKind(result, DateTimeKind.Utc);
                return true;
            }
            else
            {
                result = DateTime.MinValue;
                return false;
            }
        }

        private static bool TryParseEventDate(string value, ref DateTime result)
        {
            System.IFormatProvider provider = System.Globalization.CultureInfo.InvariantCulture;
            System.Globalization.DateTimeStyles styles = System.Globalization.DateTimeStyles.None;
            string str1 = global::App.Resources.StringTable.DatePattern();
            // DatePattern may match anywhere in the value, so text before or after the date is
            // ignored.
            System.Text.RegularExpressions.Match match1 = System.Text.RegularExpressions.Regex.Match(value, str1);
            string str2;
            string str3;
            string[] strArray;

            // When DatePattern finds nothing, the else branch below tries the publish-date format
            // instead, giving a Utc-kind result. When a date is found but then fails to parse, no
            // fallback is tried and the method fails.
            if (match1.Success)
            {
                str2 = match1.Value;
                // Every occurrence of the date text is removed before the time search, so digits
                // belonging to the date cannot be matched as the time.
                System.Text.RegularExpressions.Match match2 = System.Text.RegularExpressions.Regex.Match(value.Replace(str2, string.Empty), global::App.Resources.StringTable.TimePattern());

                if (match2.Success)
                {
                    str3 = string.Empty;
                    str3 = str2 + match2.Value;

                    // A trailing TimeZoneSuffix is swapped for TimeZoneReplacement; string.Replace
                    // changes every occurrence, not only the one at the end.
                    if (str3.EndsWith(global::App.Resources.StringTable.TimeZoneSuffix()))
                    {
                        str3 = str3.Replace(global::App.Resources.StringTable.TimeZoneSuffix(), global::App.Resources.StringTable.TimeZoneReplacement());
                    }

                    strArray = new string[4] {
                            global::App.Resources.StringTable.DateTimeFormat1(),
                            global::App.Resources.StringTable.DateTimeFormat2(),
                            global::App.Resources.StringTable.DateTimeFormat3(),
                            global::App.Resources.StringTable.DateFormat()
                        };
                    DateTimeOffset dateTimeOffset = new DateTimeOffset(DateTime.MinValue, new TimeSpan(0, 0, 0));

                    // The four formats are tried in order. A parsed offset is converted to the
                    // machine's local time, so the same input gives different clock values on
                    // machines in different time zones.
                    if (DateTimeOffset.TryParseExact(str3, strArray, provider, styles, out dateTimeOffset))
                    {
                        result = dateTimeOffset.LocalDateTime;
                        return true;
                    }
                }
                else
                {
                    // With a date but no time, only the date is parsed, and it is marked Local
                    // without any conversion.
                    string str4 = global::App.Resources.StringTable.DateFormat();
                    DateTime dateTime2 = DateTime.MinValue;

                    if (System.DateTime.TryParseExact(str2, str4, provider, styles, out dateTime2))
                    {
                        result = dateTime2;
                        result = DateTime.SpecifyKind(result, DateTimeKind.Local);
                        return true;
                    }
                }
            }
            else if (TryParsePublishDate(value, ref result))
            {
                return true;
            }

            // Every failing path ends here with MinValue and false, overwriting whatever value the
            // caller passed in.
            result = DateTime.MinValue;
            return false;
        }
    }
}
