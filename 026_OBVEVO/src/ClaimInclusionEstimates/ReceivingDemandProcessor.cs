/*
 * Links published bankruptcy-register notices about received creditor demands to the creditor
 * claims of each procedure, then records the notice's number, date and identifier on the matching
 * demand row. ProcessReceivingDemands opens one database connection, wraps it in a processor and
 * runs the per-procedure loop. For each procedure the processor loads candidate demand/message
 * pairs, loads claims from the registry and from creditor statements, and parses each message's
 * XML once. It then matches each demand's claim to a message by receipt date and creditor
 * identity. The constructor sets the shared state: the open connection, the procedure list and
 * three callbacks. A failure in one procedure is reported, and the loop moves on to the next.
 */
using System.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using OBVEVO.DataExchange;
using log4net;
using GARTARO.DBHelpers;
using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.AutomationEFRSB.Models.MessageData.Participants;
using GARTARO.AutomationEFRSB.Models.MessageData.Demands;
using GARTARO.AutomationEFRSB.Models.MessageData;

namespace ClaimInclusionEstimates
{
    /// <summary>
    /// Учёт сообщений ЕФРСБ о получении требований кредиторов
    /// </summary>
    internal class ReceivingDemandProcessor
    {
        /// <summary>
        /// One logger shared by all instances and by the static entry point, which logs before any
        /// instance exists.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(ReceivingDemandProcessor));

        /// <summary>
        /// Коды типов сообщений ЕФРСБ
        /// </summary>
        const short connCode = 25;

        /// <summary>
        /// Matched against the message type column of ElrolorMessages, so only bodies of this type
        /// reach ParseMessageXml, which reads each body with the ReceivingCreditorDemand2 parser.
        /// </summary>
        const string msgBodyCode = "ReceivingCreditorDemand2";


        /// <summary>
        /// идентификатор типа контакта физ.лица
        /// </summary>
        private readonly Guid PersonTypeGuid = new Guid("00000001-0000-0000-0000-000000000000");

        /// <summary>
        /// соединение с БД и список процедур
        /// </summary>
        private IDbConnection conn = null;
        /// <summary>
        /// May be null or empty; TackIn() then returns without touching the database.
        /// </summary>
        private IEnumerable<DataTransferProcedureInfo> procData = null;

        /// <summary>
        /// делегат проверки отменены ли операции
        /// </summary>
        internal Action CheckIfCancelled { get; set; }

        /// <summary>
        /// делегат для информационного сообщения
        /// </summary>
        internal Action<string> SendMessage { get; set; }

        /// <summary>
        /// делегат для сообщения об ошибке
        /// </summary>
        internal Action<string> SendError { get; set; }

        /// <summary>
        /// учесть сообщения ЕФРСБ о получении требований по списку процедур
        /// </summary>
        public static void ProcessReceivingDemands(List<DataTransferProcedureInfo> procedureList, Action CheckIfCancelled, Action<string> SendMessage, Action<string> SendError)
        {
            // The connection is opened here rather than in the constructor, so every query method
            // can assume it is already open.
            IDbConnection conn = DbConnectionUtils.GetConnectionByConfig();
            try
            {
                conn.Open();
            }
            catch (Exception ex)
            {
                // An open failure is reported once and ends the whole run, because no procedure
                // can be processed without the connection.
                log.Error("Произошла ошибка при открытии соединения до базы данных LORDATEC перед учётом сообщений ЕФРСБ о получении требований кредиторов", ex);
                // SendError is checked here because no instance exists yet to replace a null
                // callback with a no-op.
                if (SendError != null)
                    SendError("Произошла ошибка при открытии соединения до базы данных LORDATEC перед учётом сообщений ЕФРСБ о получении требований кредиторов");
                return;
            }

            // The connection is disposed after all procedures finish, and also when cancellation
            // or any other exception escapes TackIn().
            using (conn)
            {
                var demandsAppMarking = new ReceivingDemandProcessor(conn, procedureList, CheckIfCancelled, SendMessage, SendError);
                demandsAppMarking.TackIn();
            }       
        }

        /// <summary>
        ///  конструктор
        /// </summary>
        public ReceivingDemandProcessor(IDbConnection conn, IEnumerable<DataTransferProcedureInfo> procedureList, Action CheckIfCancelled, Action<string> SendMessage, Action<string> SendError)
        {
            this.conn = conn;
            this.procData = procedureList;

            // Null callbacks become no-ops, so the rest of the class calls them without null
            // checks.
            this.CheckIfCancelled = CheckIfCancelled ?? (() => {});
            this.SendMessage = SendMessage ?? (msg => {});
            this.SendError = SendError ?? (msg => { });
        }

        /// <summary>
        /// учёт сообщений ЕФРСБ о получении требований кредиторов
        /// </summary>
        private void TackIn()
        {
            // Nothing to do for a missing or empty procedure list; no messages are sent in that
            // case.
            if (procData == null || procData.Any() == false)
                return;
            var count = 0;
            foreach (var procedure in procData)
            {
                // Called outside the try block, so any exception it throws is not caught per
                // procedure and stops the whole loop.
                CheckIfCancelled();
                // One-based running number shown in progress messages, counting procedures that
                // were attempted.
                count++;
                try
                {
                    SendMessage(string.Format("{0}) Добавляем параметры опубликованного уведомления о получении требований для {1} \"{2}\"..", count, procedure.ProcType, procedure.DebtorInfo.ShortName));
                      
                        // Returns how many demand rows were updated; zero covers both "no
                        // candidate messages" and "no claims or no match".
                        var num = TackIn(procedure);

                        if (num > 0)
                            SendMessage(string.Format("..Завершили добавление параметров опубликованного уведомления о получении требований для {0} \"{1}\"", procedure.ProcType, procedure.DebtorInfo.ShortName));
                        else
                            SendMessage(string.Format("..Не удалось обнаружить сообщения о включении заявленных требований для {0} \"{1}\"", procedure.ProcType, procedure.DebtorInfo.ShortName));                    
                }
                catch (Exception ex)
                {
                    // Errors from loaders, the database update or bad procedure data are caught
                    // here, so one failing procedure does not stop the others.
                    log.Error("Произошла ошибка во время учёта объявлений ЕФРСБ об уведомлении о получении требования", ex);                    
                    SendError(string.Format("..Произошла ошибка во время учёта объявлений ЕФРСБ об уведомлении о получении требования по процедуре {0} \"{1}\"", procedure.ProcType, procedure.DebtorInfo.ShortName));
                }
            }
        }

        private int TackIn(DataTransferProcedureInfo process)
        {
            // Each pair is one joined row of a demand and a message; demands and messages repeated
            // across rows share one object each.
            List<DemandMessagePair> messages = LoadDataFromDB(process.DebtorInfo.ID, process.ManProcID);
            if (messages.Count == 0)
                return 0;

            // Registry claims and statement claims are merged into one list, because a demand's
            // ItemId may point to either kind of record.
            var claims = LoadClaims(process.ManProcID);

            var claimAppStatementdents = LoadClaimsStatement(process.ManProcID);
            claims.AddRange(claimAppStatementdents);
            // With no claims no demand can be matched, so the work is skipped before any XML is
            // parsed.
            if (claims.Count == 0)
                return 0; 
            
            // Repeated message objects appear several times here; ParseMessageXml skips those
            // already parsed, so each body is parsed once.
            var messageData = messages.Select(m => m.ElrolorMessagesRow);
            ParseMessageXml(messageData); // парсинг xml сообщений
            int count = 0;
            // Grouping by demand Id collects every candidate message for one demand, so each
            // demand is handled and updated at most once.
            var groups = messages.GroupBy(m => m.EfrsbDemandRow.Id, m => m);
            foreach (var group in groups)
            {
                // All pairs in a group share the same demand instance, so taking the first is
                // enough.
                var efrsbDemandRow = group.First().EfrsbDemandRow;
                var itemId = efrsbDemandRow.ItemId;
                // ItemId holds either a registry claim id or a statement id, both stored in
                // ClaimId; a demand with no matching claim is skipped.
                var claim = claims.FirstOrDefault(x => x.ClaimId == itemId);

                if (claim == null)
                    continue;
                // Only messages that are parsed and that name this claim's creditor with the same
                // receipt date are returned.
                var cur = LinkClaimMessage(claim, group.Select(g => g.ElrolorMessagesRow));
                foreach (var messageId in cur.Keys)
                {
                                     
                    var elrolorMessage = cur[messageId];
                    var demand = group.First().EfrsbDemandRow;
                    int number = 0;
                    // A message whose number is not an integer is skipped, and the next candidate
                    // is tried; "123" becomes 123, while "12A" falls through.
                    if (int.TryParse(elrolorMessage.MessageNumber, out number))
                    {
                        demand.MessageNumber = number;
                        // The identifier written back comes from the parsed XML, not from the
                        // message_guid column read by LoadDataFromDB.
                        demand.MessageEfrsbIdentify = elrolorMessage.ParsedData.MessageGUID;
                        demand.MessageDate = elrolorMessage.PublishDate;

                        UpdateDemand(demand);
                        count++;

                        // Stops after the first usable message, so at most one update is made per
                        // demand.
                        break;
                    }
                }
            }

            // Count of demand rows updated for this procedure; the caller only checks whether it
            // is above zero.
            return count;
        }

        /// <summary>
        /// загрузка информации из таблиц БД
        /// </summary>
        private List<DemandMessagePair> LoadDataFromDB(Guid debtorId, Guid procedureId )
        {
            // Builds the candidate query, which joins messages and demands only through the
            // debtor. Every message of the right type is paired with every open demand of that
            // debtor whose date window holds the publish date.
            StringBuilder sql = new StringBuilder();

            sql.AppendLine("SELECT ed.Id AS ed_id, ed.manager_procedure_id AS ed_manager_procedure_id, ed.item_id AS ed_item_id, ");
            sql.AppendLine("ed.date_need_occurrence AS ed_date_need_occurrence, ed.date_estimated AS ed_date_estimated, ");
            sql.AppendLine("em.message_number AS em_message_number, em.publish_date AS em_publish_date, em.message_guid AS em_message_guid, ");
            sql.AppendLine("em.body AS em_body, em.message_id AS em_message_id");
            sql.AppendLine("FROM ElrolorMessages AS em ");
            sql.AppendLine("INNER JOIN EfrsbDemand AS ed ON em.debtor_id = ed.debtor_id ");
            // The debtor parameter is used twice in the text and added once below.
            sql.AppendLine("WHERE em.debtor_id = @debtor_id AND ed.debtor_id = @debtor_id ");
            sql.AppendLine("AND ed.manager_procedure_id = @manproc_id ");
            sql.AppendLine("AND ed.message_type = @ed_message_type AND em.message_type = @em_message_type ");
            // Rows lacking either window bound are excluded, so both bounds are always present for
            // the range test that follows.
            sql.AppendLine("AND ed.date_need_occurrence IS NOT NULL AND ed.date_estimated IS NOT NULL ");
#region Только сообщения для заявленного требования
            // The date-part syntax differs by provider: Access uses DateValue and PostgreSQL uses
            // a ::date cast. The else spans the region end, so the PostgreSQL test is its else-if,
            // and other providers get no window clause.
            if (DBCommandsHelper.IsMSAccess(this.conn))
            {
                // Comparing only the date part lets a notice published at any time on the last
                // day, ed.date_estimated, still fall inside the window.
                sql.AppendLine("AND ed.date_need_occurrence <= DateValue(em.publish_date) AND DateValue(em.publish_date) <= ed.date_estimated ");
            }
            else
#endregion            
            if (DBCommandsHelper.IsPostgresql(this.conn))
            {
                sql.AppendLine("AND ed.date_need_occurrence <= (em.publish_date)::date AND (em.publish_date)::date <= ed.date_estimated ");
            }
            // Only demands without a message number are loaded, so demands filled by an earlier
            // run are not reprocessed.
            sql.AppendLine("AND (ed.message_number is null or '' = ed.message_number)");

            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            DBCommandsHelper.AddParameterWithValue(cmd, "@debtor_id", DbType.Guid, debtorId);
            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, procedureId);
            // connCode filters the demand type in EfrsbDemand as an integer. msgBodyCode filters
            // the message type in ElrolorMessages as a string.
            DBCommandsHelper.AddParameterWithValue(cmd, "@ed_message_type", DbType.Int32, connCode);
            DBCommandsHelper.AddParameterWithValue(cmd, "@em_message_type", DbType.String, msgBodyCode);

            var list = new List<DemandMessagePair>();
            // The dictionaries make each demand and each message one shared object across all
            // rows. Parsing results and field updates made later are therefore seen through every
            // pair.
            var messages = new Dictionary<int, ElrolorMessageRow>();
            var demands = new Dictionary<Guid, EfrsbDemandRow2>();

            try
            {
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DemandMessagePair r = new DemandMessagePair();

                            Guid efrsbDemandId = ReadOrDefault<Guid>(reader, "ed_id");
                            // A demand's own columns are read only the first time its Id appears;
                            // later rows reuse the stored object.
                            if (!demands.ContainsKey(efrsbDemandId))
                            {
                                EfrsbDemandRow2 demand = new EfrsbDemandRow2();
                                demand.Id = efrsbDemandId;
                                r.EfrsbDemandRow = demand;
                                demands.Add(efrsbDemandId, demand);

                                demand.ManProcId = ReadOrDefault<Guid>(reader, "ed_manager_procedure_id");
                                demand.ItemId = ReadOrDefault<Guid>(reader, "ed_item_id");
                                demand.DateNeedOccurrence = ReadOrDefault<DateTime>(reader, "ed_date_need_occurrence");
                                demand.DateEstimated = ReadOrDefault<DateTime>(reader, "ed_date_estimated");
                            }
                            else
                            {
                                r.EfrsbDemandRow = demands[efrsbDemandId];
                            }

                            int messageId = ReadOrDefault<int>(reader, "em_message_id");
                            // Same de-duplication for messages. A message shared by three demands
                            // yields three pairs but one ElrolorMessageRow.
                            if (!messages.ContainsKey(messageId))
                            {
                                ElrolorMessageRow message = new ElrolorMessageRow();
                                message.MessageId = messageId;
                                r.ElrolorMessagesRow = message;
                                messages.Add(messageId, message);

                                message.MessageId = ReadOrDefault<int>(reader, "em_message_id");
                                message.MessageNumber = ReadOrDefault<string>(reader, "em_message_number");
                                message.PublishDate = ReadOrDefault<DateTime>(reader, "em_publish_date");
                                message.MessageGUID = ReadOrDefault<Guid?>(reader, "em_message_guid");
                                message.Body = ReadOrDefault<string>(reader, "em_body");
                            }
                            else
                            {
                                r.ElrolorMessagesRow = messages[messageId];
                            }

                            list.Add(r);
                        }
                    }
                }

                return list;
            }
            catch (Exception ex)
            {
                // Reader or query errors are wrapped with the procedure id and rethrown; the
                // per-procedure loop in TackIn() catches them.
                throw new ApplicationException(string.Format("Ошибка при загрузке сведений о сообщениях ЕФРСБ о получении требований, для учёта, по процедуре {0}.", procedureId), ex);
            }
        }

        /// <summary>
        /// загрузить список требований
        /// </summary>
        private List<CreditorClaimRow2> LoadClaims(Guid manProcId)
        {
            // Loads root claims of this procedure from the creditor registry together with the
            // creditor's identifiers and name parts.
            StringBuilder sql = new StringBuilder();

            sql.AppendLine("SELECT CC.claim_id, CR.registry_id, C.contact_id, ");
            sql.AppendLine("CC.claim_sum, CC.date_in, CC.receipt_date, C.inn, C.ogrn, ");
            sql.AppendLine("C.lastname, C.firstname, C.middlename, C.type_id ");
            // The first join is parenthesised, which MS Access requires when a query chains two
            // joins.
            sql.AppendLine("FROM (CreditorClaim CC ");
            sql.AppendLine("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
            sql.AppendLine("INNER JOIN Contact C ON C.contact_id = CR.contact_id ");
            sql.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (1, 2, 3, 10, 41, 42, 43, 44, 50) ");
            // Only root claims are kept (root_id equal to claim_id), and rows with status 1 are
            // left out.
            sql.AppendLine("AND CC.root_id = CC.claim_id AND (CC.status IS NULL OR CC.status <> 1)");


            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);

            var res = new List<CreditorClaimRow2>();

            try
            {
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            CreditorClaimRow2 cl = new CreditorClaimRow2();

                            Guid contactTypeId = Guid.Empty;
                            // Empty defaults keep name parts as strings for ParseName and for the
                            // comparison in CompareCreditors.
                            string lastName = "", firstName = "", middleName = "";

                            cl.ClaimId = ReadOrDefault<Guid>(reader, "claim_id");
                            cl.RegistryId = ReadOrDefault<Guid>(reader, "registry_id");
                            cl.ContactId = ReadOrDefault<Guid>(reader, "contact_id");
                            cl.ClaimSum = ReadOrDefault<decimal>(reader, "claim_sum");
                            cl.DateIn = ReadOrDefault<DateTime?>(reader, "date_in");
                            cl.ReceiptDate = ReadOrDefault<DateTime?>(reader, "receipt_date");
                            // INN and OGRN are given empty-string fallbacks; CompareCreditors
                            // never matches on an empty identifier from the message.
                            cl.CreditorINN = ReadOrDefault<string>(reader, "inn", "");
                            cl.CreditorOGRN = ReadOrDefault<string>(reader, "ogrn", "");
                            lastName = ReadOrDefault<string>(reader, "lastname", "");
                            firstName = ReadOrDefault<string>(reader, "firstname", "");
                            middleName = ReadOrDefault<string>(reader, "middlename", "");
                            contactTypeId = ReadOrDefault<Guid>(reader, "type_id");
                            // Only a contact whose type equals PersonTypeGuid counts as a person;
                            // any other type, including an empty Guid, does not.
                            cl.IsPerson = (contactTypeId == PersonTypeGuid);
                            if (cl.IsPerson)
                                cl.CreditorName = ParseName(lastName, firstName, middleName);
                            else
                                cl.CreditorName = lastName;

                            res.Add(cl);
                        }
                    }
                }
                return res;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format("Ошибка при загрузке требований РТК по процедуре {0}.", manProcId), ex);
            }
        }

        /// <summary>
        /// Loads creditor statements of the procedure as claim rows, so they can be matched like
        /// registry claims; RegistryId, ContactId and DateIn keep their default values.
        /// </summary>
        private List<CreditorClaimRow2> LoadClaimsStatement(Guid manProcId)
        {
            var psqlSql = @"
SELECT id_statement, claim_sum, receipt_date, creditor_inn,
creditor_ogrn, creditor_name, creditor_is_organization
FROM acap_statement
WHERE manproc_id = @manproc_id";

            var cmd = conn.CreateCommand();
            cmd.CommandText = psqlSql;
            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);

            var res = new List<CreditorClaimRow2>();

            try
            {
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var cl = new CreditorClaimRow2();
                            // The statement id is put into ClaimId so a demand's ItemId can point
                            // to a statement as well as to a registry claim.
                            cl.ClaimId = ReadOrDefault<Guid>(reader, "id_statement");
                            cl.ClaimSum = ReadOrDefault<decimal>(reader, "claim_sum");
                            cl.ReceiptDate = ReadOrDefault<DateTime?>(reader, "receipt_date");
                            cl.CreditorINN = ReadOrDefault<string>(reader, "creditor_inn", "");
                            cl.CreditorOGRN = ReadOrDefault<string>(reader, "creditor_ogrn", "");
                            cl.CreditorName = ReadOrDefault<string>(reader, "creditor_name", "");
                            // The flag falls back to true, so a statement is treated as a person
                            // only when it is read as not an organization.
                            cl.IsPerson = !ReadOrDefault<bool>(reader, "creditor_is_organization", true);

                            res.Add(cl);
                        }
                    }
                }
                return res;
            }
            catch (Exception ex)
            {
                // Wrapped like the other loaders so the per-procedure loop reports which procedure
                // failed.
                throw new ApplicationException(string.Format("Ошибка при загрузке заявлений кредитора по процедуре {0}.", manProcId), ex);
            }
        }

        /// <summary>
        /// сформировать имя из его составляющих
        /// </summary>
        private string ParseName(string lastName, string firstName, string middleName)
        {            
            // Parts are joined with single spaces and only the ends are trimmed; for example "A",
            // "B" and "" give "A B".
            return string.Format("{0} {1} {2}", lastName,firstName,middleName).Trim();
        }

        /// <summary>
        /// парсинг сообщений ЕФРСБ 
        /// </summary>
        private void ParseMessageXml(IEnumerable<ElrolorMessageRow> messages)
        {
            foreach (var message in messages)
            {
                try
                {                    
                    // Already-parsed messages are skipped, because one message object can appear
                    // in many pairs and is parsed once.
                    if (message.ParsedData == null)
                    {
                        // разбор XML
                        message.ParsedData = GARTARO.AutomationEFRSB.Controllers.EfrsbMessageParseHelper.GetReceivingCreditorDemand2Message(message.Body);
                    }
                }
                catch (Exception ex)
                {
                    // Parse failures are only logged; ParsedData stays null, and LinkClaimMessage
                    // later ignores that message.
                    log.ErrorFormat("Ошибка при парсинге сообщения ЕФСРБ №{0}: {1}", message.MessageId, ex.Message);
                }
            }
        }

        /// <summary>
        /// провести связку сообщений с требованиями в РТК
        /// </summary>
        private Dictionary<int, ElrolorMessageRow> LinkClaimMessage(CreditorClaimRow2 c, IEnumerable<ElrolorMessageRow> messages)
        {
            // Keyed by message id, so each message is returned at most once for a claim.
            Dictionary<int, ElrolorMessageRow> result = new Dictionary<int, ElrolorMessageRow>();
            foreach (var message in messages)
            {
                // Unparsed messages cannot be checked against the claim and are dropped.
                if (message.ParsedData == null)
                    continue;

                if (result.ContainsKey(message.MessageId))
                    continue;

                var data = message.ParsedData;
                // One message can list several demands; the message matches if any one of them
                // fits the claim.
                var demands = data.MessageInfo.ReceivingCreditorDemand2.Demands;
                foreach (var demand in demands)
                {
                    // Both dates must be present, and only their calendar days are compared. A
                    // received time of 14:30 matches a stored midnight on the same day, while a
                    // missing date on either side never matches.
                    bool receiveEquals = c.ReceiptDate.HasValue && demand.DateReceived.HasValue && demand.DateReceived.Value.Date == c.ReceiptDate.Value.Date;
                    if (receiveEquals)
                    {
                        var creditor = demand.Creditor;
                        if (CompareCreditors(creditor, c))
                        {
                            result.Add(message.MessageId, message);
                            // The first matching demand is enough, so the rest of that message's
                            // demands are not examined.
                            break;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// сравнить кредитора из сообщения ЕФРСБ с требованием в РТК
        /// </summary>
        private bool CompareCreditors(Participant creditor, CreditorClaimRow2 claim)
        {
            // Checks run in order INN, OGRN, then OGRNIP, and the first hit returns true. An empty
            // or null identifier in the message never matches, even when the claim's value is also
            // empty.
            if (!String.IsNullOrEmpty(creditor.Inn) && creditor.Inn == claim.CreditorINN)
                return true;
            if (!String.IsNullOrEmpty(creditor.Ogrn) && creditor.Ogrn == claim.CreditorOGRN)
                return true;
            // The individual entrepreneur's registration number is compared with the claim's OGRN
            // field, because the claim row has only one registration number field.
            if (!String.IsNullOrEmpty(creditor.Ogrnip) && creditor.Ogrnip == claim.CreditorOGRN)
                return true;

            // The name is compared only for claims marked as persons, and only when no identifier
            // matched first.
            if (creditor.Fio != null && claim.IsPerson)
            {
                var fio = creditor.Fio;
                string fioStr = ParseName(fio.LastName, fio.FirstName, fio.MiddleName);
                // The comparison is exact and case-sensitive on names built by ParseName, so
                // spacing and letter case must agree on both sides.
                if (fioStr == claim.CreditorName)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// обновить объект сведений о сообщениях ЕФРСБ в БД
        /// </summary>
        private void UpdateDemand(EfrsbDemandRow2 demand)
        {
            // Writes the message number, date and register identifier chosen in
            // TackIn(DataTransferProcedureInfo) back to the demand row with the same id.
            StringBuilder sql = new StringBuilder();
            sql.AppendLine("UPDATE EfrsbDemand ");
            sql.AppendLine("SET message_number=@message_number, message_date=@message_date, message_efrsb_identity=@message_efrsb_identity ");
            sql.AppendLine("WHERE id=@id");

            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            DBCommandsHelper.AddParameterWithValue(cmd, "@message_number", DbType.Int32, demand.MessageNumber);
            // Date and identifier are nullable and go through DbValue before they are bound,
            // unlike the integer number and the id.
            DBCommandsHelper.AddParameterWithValue(cmd, "@message_date", DbType.DateTime, DBCommandsHelper.DbValue(demand.MessageDate));
            DBCommandsHelper.AddParameterWithValue(cmd, "@message_efrsb_identity", DbType.Guid, DBCommandsHelper.DbValue(demand.MessageEfrsbIdentify));
            DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, demand.Id);

            try
            {
                // Each update runs on its own, and this method opens no transaction, so updates
                // already made for a procedure stay if a later one fails.
                using (cmd)
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                log.DebugFormat("Ошибка при обновлении сведений о сообщениях ЕФРСБ (EfrsbDemand) по идентификатору {0}. (Номер сообщения: {1}, Дата публикации: {2:dd.MM:yyyy}, GUID: {3}, Текст ошибки: \"{4}\".", demand.Id, demand.MessageNumber, demand.MessageDate, demand.MessageEfrsbIdentify, ex.Message);
                // The wrapped exception stops the current procedure at this demand, and the loop
                // in TackIn() goes on with the next procedure.
                throw new ApplicationException(string.Format("Ошибка при обновлении сведений о сообщениях ЕФРСБ (EfrsbDemand) по идентификатору {0}.", demand.Id), ex);
            }
        }

        /// <summary>
        /// читать из БД данные
        /// </summary>
        private T ReadOrDefault<T>(IDataReader reader, string columnName, T defaultValue = default(T))
        {
            // Passes the caller's fallback value on to the shared helper, so each call site
            // chooses its own default, such as "" for text columns.
            return DBCommandsHelper.ReadOrDefault<T>(reader, columnName, defaultValue);
        }


        /// <summary>
        /// One joined query row, holding references to the shared demand object and the shared
        /// message object.
        /// </summary>
        private class DemandMessagePair
        {
            public ElrolorMessageRow ElrolorMessagesRow { get; set; }
            public EfrsbDemandRow2 EfrsbDemandRow { get; set; }
        }

        /// <summary>
        /// Message loaded from ElrolorMessages; MessageNumber stays as text until TackIn tries to
        /// parse it as an integer.
        /// </summary>
        private class ElrolorMessageRow
        {
            public int MessageId { get; set; }
            public DateTime PublishDate { get; set; }
            public string Body { get; set; }
            public string MessageNumber { get; set; }
            public Guid? MessageGUID { get; set; }

            /// <summary>
            /// Filled by ParseMessageXml and left null when parsing fails; a null value excludes
            /// the message from matching.
            /// </summary>
            public ReceivingCreditorDemand2_MessageData ParsedData { get; set; }
        }

        /// <summary>
        /// Demand row being filled in; the message fields are set by TackIn just before
        /// UpdateDemand writes them.
        /// </summary>
        private class EfrsbDemandRow2
        {
            public Guid Id { get; set; }
            public Guid ItemId { get; set; }
            public Guid? MessageEfrsbIdentify { get; set; }
            public DateTime? DateNeedOccurrence { get; set; }
            public DateTime? DateEstimated { get; set; }
            public int MessageNumber { get; set; }
            public DateTime? MessageDate { get; set; }
            public Guid ManProcId { get; set; }
        }

        /// <summary>
        /// Common shape for registry claims and creditor statements, so both kinds pass through the
        /// same matching code.
        /// </summary>
        private class CreditorClaimRow2
        {
            public Guid ClaimId { get; set; }
            public Guid RegistryId { get; set; }
            public Guid ContactId { get; set; }
            public decimal ClaimSum { get; set; }
            public DateTime? DateIn { get; set; }
            public string CreditorINN { get; set; }
            public string CreditorOGRN { get; set; }
            public string CreditorName { get; set; }
            public bool IsPerson { get; set; }
            public DateTime? ReceiptDate { get; set; }
        }
    }
}
