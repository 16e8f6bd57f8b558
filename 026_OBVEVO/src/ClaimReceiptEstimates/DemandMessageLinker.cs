using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using log4net;
using System.Linq;
using GARTARO.DBHelpers;
using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.AutomationEFRSB.Models.MessageData.Demands;
using GARTARO.AutomationEFRSB.Models.MessageData.Participants;
using OBVEVO.DataExchange;
using GARTARO.AutomationEFRSB.Models.MessageData;

namespace ClaimReceiptEstimates
{
    /// <summary>
    /// Класс для учёта объявлений ЕФРСБ о включении заявленных требований кредиторов
    /// </summary>
    internal class DemandMessageLinker
    {
        /// <summary>
        /// Логгер
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(DemandMessageLinker));

        /// <summary>
        /// Код типа сообщения ЕФРСБ о включении заявленных требований кредиторов 
        /// </summary>
        private const short EfrsbDemandMessageTypeCode = 26;

        /// <summary>
        /// Тип сообщения ЕФРСБ о включении заявленных требований кредиторов
        /// </summary>
        private const string EfrsbDemandMessageType = "CreditorsDemandRegistered";

        /// <summary>
        /// Код очереди "РТК"
        /// </summary>
        private const int QueueRtk = 41;

        /// <summary>
        /// Код очереди "РТКПовТр"
        /// </summary>
        private const int QueueRtkRepeated = 42;

        /// <summary>
        /// Код очереди "РТКТреб"
        /// </summary>
        private const int QueueRtkDemand = 43;

        /// <summary>
        /// Код очереди "РТКПовТрТреб"
        /// </summary>
        private const int QueueRtkRepeatedDemand = 44;

        /// <summary>
        /// Код очереди "Отказ"
        /// </summary>
        private const int QueueRefusal = 10;

        /// <summary>
        /// Код очереди "ОтказВход"
        /// </summary>
        private const int QueueRefusalIncoming = 3;

        /// <summary>
        /// Код очереди "ОтлОтказ"
        /// </summary>
        private const int QueueDeferredRefusal = 50;

        /// <summary>
        /// Идентификатор типа контрагента "физическое лицо"
        /// </summary>
        private readonly Guid personContactTypeId = new Guid("00000001-0000-0000-0000-000000000000");

        /// <summary>
        /// Соответствие очередей реестра требований кредиторов и кодов очередей из сообщений ЕФРСБ
        /// </summary>
        private readonly Dictionary<int, CreditorsDemandRegistered_Queues> queueMap = null;

        /// <summary>
        /// Соответствие очередей реестра требований кредиторов и кодов очередей из сообщений ЕФРСБ для процедур застройщиков
        /// </summary>
        private readonly Dictionary<int, CreditorsDemandRegistered_Queues> builderQueueMap = null;

        /// <summary>
        /// Объект подключения до БД данных LORDATEC
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Процедура проверки необходимости отмены
        /// </summary>
        internal Action CheckIfCancelled { get; set; }

        /// <summary>
        /// Действие для передачи в родительский интерфейс информации о ходе выполнения
        /// </summary>
        internal Action<string> SendMessage { get; set; }

        /// <summary>
        /// Действие для передачи ошибок в родительский интерфейс
        /// </summary>
        internal Action<string> SendError { get; set; }

        /// <summary>
        /// Список процедур для добавления информации о сообщениях ЕФРСБ о включении заявленных требований в параметры
        /// </summary>
        private IEnumerable<DataTransferProcedureInfo> procedures;

        /// <summary>
        /// Открывает подключение до базы данных LORDATEC и, если соединение установлено, обрабатывает каждую процедуру
        /// </summary>
        /// <param name="procedureList">Список процедур для добавления информации о сообщениях ЕФРСБ о включении заявленных требований в параметры</param>
        /// <param name="checkIfCancelled">Процедура проверки необходимости отмены</param>
        /// <param name="sendMessage">Действие для передачи в родительский интерфейс информации о ходе выполнения</param>
        /// <param name="sendError">Действие для передачи ошибок в родительский интерфейс</param>
        public static void Run(List<DataTransferProcedureInfo> procedureList, Action checkIfCancelled, Action<string> sendMessage, Action<string> sendError)
        {
            // The connection settings come from the application configuration.
            IDbConnection conn = DbConnectionUtils.GetConnectionByConfig();

            try
            {
                conn.Open();
            }
            catch (Exception ex)
            {
                DemandMessageLinker.log.Error("Произошла ошибка при открытии соединения до базы данных LORDATEC перед учётом сообщений ЕФРСБ о включении требований кредиторов", ex);
                if (sendError != null)
                    sendError("Произошла ошибка при открытии соединения до базы данных LORDATEC перед учётом сообщений ЕФРСБ о включении требований кредиторов");
                return;
            }

            // The connection is disposed after processing, including when ProcessProcedures
            // throws. If Open fails, the method returns before reaching this block.
            using (conn)
            {
                // Создание объекта класса для обработки сообщений и передача объекта подключения
                DemandMessageLinker linker = new DemandMessageLinker(conn, procedureList, checkIfCancelled, sendMessage, sendError);

                // Вызов метода добавления информации о сообщениях ЕФРСБ о включении заявленных требований
                linker.ProcessProcedures();
            }
        }

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="conn">Объект подключения до базы данных</param>
        /// <param name="procedureList">Список процедур для добавления информации о сообщениях ЕФРСБ о включении заявленных требований в параметры</param>
        /// <param name="CheckIfCancelled">Процедура проверки необходимости отмены</param>
        /// <param name="SendMessage">Действие для передачи в родительский интерфейс информации о ходе выполнения</param>
        /// <param name="SendError">Действие для передачи ошибок в родительский интерфейс</param>
        public DemandMessageLinker(IDbConnection conn, IEnumerable<DataTransferProcedureInfo> procedureList, Action CheckIfCancelled, Action<string> SendMessage, Action<string> SendError)
        {
            // Присвоение параметров
            connection = conn;
            procedures = procedureList;
            // Null callbacks are replaced by no-op delegates, so the rest of the class calls them
            // without null checks.
            this.CheckIfCancelled = CheckIfCancelled ?? (() => { });
            this.SendMessage = SendMessage ?? ((_) => { });
            this.SendError = SendError ?? ((_) => { });

            // Создание словаря соответствия очередей реестра требований кредиторов и кодах очередей из сообщений ЕФРСБ о включении заявленных требований кредиторов
            queueMap = CreateQueueMap();

            // Создание словаря соответствия очередей реестра требований кредиторов и кодах очередей из сообщений ЕФРСБ о включении заявленных требований кредиторов для процедур застройщиков
            builderQueueMap = CreateBuilderQueueMap();
        }

        /// <summary>
        /// Создаёт словарь соответствия очередей реестра требований кредиторов и кодах очередей из сообщений ЕФРСБ о включении заявленных требований кредиторов
        /// </summary>
        /// <returns></returns>
        private Dictionary<int, CreditorsDemandRegistered_Queues> CreateQueueMap()
        {
            Dictionary<int, CreditorsDemandRegistered_Queues> map = new Dictionary<int, CreditorsDemandRegistered_Queues>();
            // Очереди с включёнными требованиями (Иск + Об_Завед)
            map.Add(1, CreditorsDemandRegistered_Queues.FirstQueue); // Входящий иск
            // Several registry queues share one notice code. Queues 41–44 all map to OutOfQueues.
            map.Add(2, CreditorsDemandRegistered_Queues.SecondQueue); // Об_Зарегистрировано
            map.Add(3, CreditorsDemandRegistered_Queues.ThirdQueue); // ОтказВход
            // Очереди с частично включёнными требованиями (Иск + Об_Завед)
            map.Add(41, CreditorsDemandRegistered_Queues.OutOfQueues); // РТК
            map.Add(42, CreditorsDemandRegistered_Queues.OutOfQueues); // РТКПовТр
            map.Add(43, CreditorsDemandRegistered_Queues.OutOfQueues); // РТКТреб
            map.Add(44, CreditorsDemandRegistered_Queues.OutOfQueues); // РТКПовТрТреб
            // Очередь с отклонёнными требованиями
            map.Add(DemandMessageLinker.QueueDeferredRefusal, CreditorsDemandRegistered_Queues.Other); // ОтлОтказ
            
            return map;
        }

        /// <summary>
        /// Создаёт словарь соответствия очередей реестра требований кредиторов и кодах очередей из сообщений ЕФРСБ о включении заявленных требований кредиторов для процедур застройщиков
        /// </summary>
        /// <returns></returns>
        private Dictionary<int, CreditorsDemandRegistered_Queues> CreateBuilderQueueMap()
        {
            Dictionary<int, CreditorsDemandRegistered_Queues> map = new Dictionary<int, CreditorsDemandRegistered_Queues>();
            // Очереди с включёнными требованиями (Иск + Об_Завед)
            map.Add(1, CreditorsDemandRegistered_Queues.FirstQueue); // Входящий иск
            map.Add(2, CreditorsDemandRegistered_Queues.SecondQueue); // Об_Зарегистрировано
            // The builder map additionally maps queue 10 and gives queue 3 a different code than
            // the regular map.
            map.Add(10, CreditorsDemandRegistered_Queues.ThirdQueue); // Отказ
            map.Add(3, CreditorsDemandRegistered_Queues.FourthQueue); // ОтказВход
            // Очереди с частично включёнными требованиями (Иск + Об_Завед)
            map.Add(41, CreditorsDemandRegistered_Queues.OutOfQueues); // РТК
            map.Add(42, CreditorsDemandRegistered_Queues.OutOfQueues); // РТКПовТр
            map.Add(43, CreditorsDemandRegistered_Queues.OutOfQueues); // РТКТреб
            map.Add(44, CreditorsDemandRegistered_Queues.OutOfQueues); // РТКПовТрТреб
            // Очередь с отклонёнными требованиями
            map.Add(DemandMessageLinker.QueueDeferredRefusal, CreditorsDemandRegistered_Queues.Other); // ОтлОтказ
            
            return map;
        }

        /// <summary>
        /// Выполняет добавление параметров опубликованных сообщений ЕФРСБ о заявленных требованиях в соответствии со списком процедур
        /// </summary>
        private void ProcessProcedures()
        {
            if (procedures == null)
                return;
            if (!procedures.Any())
                return;

            // Builder ids are loaded once for the whole run. If this fails, no procedure is
            // processed at all.
            HashSet<Guid> builderProcedureIds = null;
            try
            {
                builderProcedureIds = LoadBuilderProcedureIds();
            }
            catch (Exception ex)
            {
                DemandMessageLinker.log.Error("Произошла ошибка при получении идентификаторов процедур застройщиков.", ex);
                this.SendError("Произошла ошибка при получении идентификаторов процедур застройщиков, по этой причине добавление параметров опубликованных сообщений о включении заявленных требований будет отменено.");
                return;
            }

            int counter = 0;
            // Перебор и учёт информации об опубликованных реестрах требований кредиторов
            foreach (DataTransferProcedureInfo procInfo in procedures)
            {
                // This call sits outside the per-procedure try, so an exception it throws ends the
                // whole loop.
                this.CheckIfCancelled();

                counter++;
                // An error in one procedure is reported and the loop moves on to the next
                // procedure.
                try
                {
                    this.SendMessage(string.Format("{0}) Добавляем параметры опубликованного сообщения о включении заявленных требований для {1} \"{2}\"..", counter, procInfo.ProcType, procInfo.DebtorInfo.ShortName));
                    // builderProcedureIds is not null here, because a failed load returned
                    // earlier.
                    bool isBuilder = builderProcedureIds.Contains(procInfo.ManProcID);
                    // Перевычёт информации о сообщениях ЕФРСБ о заявленных требованиях
                    int updatedCount = this.ProcessProcedure(procInfo, isBuilder);
                    // A zero count covers three cases: no paired messages, no claims, or no match.
                    // All three produce the same "not found" message.
                    if (updatedCount > 0)
                        this.SendMessage(string.Format("..Завершили добавление параметров опубликованного сообщения о включении заявленных требований для {0} \"{1}\"", procInfo.ProcType, procInfo.DebtorInfo.ShortName));
                    else
                        this.SendMessage(string.Format("..Не удалось обнаружить сообщения о включении заявленных требований для {0} \"{1}\"", procInfo.ProcType, procInfo.DebtorInfo.ShortName));
                }
                catch (Exception ex)
                {
                    DemandMessageLinker.log.Error("Произошла ошибка во время учёта объявлений ЕФРСБ о включении заявленных требований", ex);
                    this.SendError(string.Format("..Произошла ошибка во время учёта объявлений ЕФРСБ о включении заявленных требований по процедуре {0} \"{1}\"", procInfo.ProcType, procInfo.DebtorInfo.ShortName));

                }
            }
        }

        /// <summary>
        /// Выполняет учёт сообщений ЕФРСБ о включении требований кредиторов в соотвествии с параметрами и требованиями РТК
        /// </summary>
        /// <param name="procInfo">Данные реестра требований кредиторов</param>
        /// <param name="isBuilder">Процедура является процедурой застройщика</param>
        /// <returns>Количество сообщений, для которых были установлены параметры публикации во время учёта</returns>
        private int ProcessProcedure(DataTransferProcedureInfo procInfo, bool isBuilder)
        {
            // Загрузка сообщений ЕФРСБ о подобии требований и требований кредиторов для текущей процедуры
            List<JoinedRow> rows = this.LoadDemandMessages(procInfo.DebtorInfo.ID, procInfo.ManProcID);
            // With no paired demands and messages there is nothing to match, and the claims are
            // not loaded.
            if (rows.Count == 0)
                return 0;

            // Загрузка реестра требований РТК
            List<CreditorClaim> claims = this.LoadClaims(procInfo.ManProcID);
            if (claims.Count == 0)
                return 0;

            // Заполнение дополнительных полей и парсинг сообщений ЕФРСБ для их сравнения
            IEnumerable<ElrolorMessageRecord> messages = rows.Select((row) => row.ElrolorMessagesRow);
            this.ParseMessages(messages);

            // Перебор всех элементов реестра в цикле
            int updatedCount = 0;
            // Each group is one EfrsbDemand row paired with every message of the demand type whose
            // publish date falls in that row's date window. The join is on debtor only, so one
            // debtor with 3 such demands and 4 such messages gives 12 rows and 3 groups.
            foreach (IGrouping<Guid, JoinedRow> group in rows.GroupBy((row) => row.EfrsbDemandRow.Id, (row) => row))
            {
                // Here the check runs inside the per-procedure try of ProcessProcedures. An
                // exception from it is caught there, logged as an error for this procedure, and
                // the loop continues.
                CheckIfCancelled();

                // Получение идентификатора объявления требования РТК
                Guid itemId = group.First().EfrsbDemandRow.ItemId;

                // Поиск данных о сообщении ЕФРСБ для требования РТК в загруженном реестре
                CreditorClaim claim = claims.FirstOrDefault((c) => c.ClaimId == itemId);
                if (claim == null)
                    continue;

                // Поиск сообщений, подходящих для публикации
                Dictionary<int, ElrolorMessageRecord> found = this.FindMatchingMessages(claim, isBuilder, group.Select((row) => row.ElrolorMessagesRow));
                // Keys are tried in the order the dictionary enumerates them until one succeeds.
                foreach (int messageId in found.Keys)
                {
                    // Получение данных о сообщении ЕФРСБ
                    ElrolorMessageRecord message = found[messageId];

                    // Получение данных о невключённых требованиях
                    DemandRecord demand = group.First().EfrsbDemandRow;

                    int messageNumber = 0;
                    // A message whose number is not an integer (empty, or containing letters) is
                    // skipped, and the next matching message is tried instead.
                    if (int.TryParse(message.MessageNumber, out messageNumber))
                    {
                        demand.MessageNumber = messageNumber;
                        // The stored identifier comes from the parsed message body, not from the
                        // em_message_guid column read earlier.
                        demand.MessageEfrsbIdentify = ((BaseMessageData)message.ParsedData).MessageGUID;
                        demand.MessageDate = message.PublishDate;

                        // Обновление данных для требования
                        this.UpdateDemand(demand);

                        updatedCount++;
                        // At most one message is written per demand. The first found key with a
                        // numeric message number wins, and the loop moves on to the next group.
                        break;
                    }
                }
            }
            return updatedCount;
        }

        /// <summary>
        /// Получает соответствие кода очереди реестра требований РТК и кода очереди в сообщении ЕФРСБ о включении заявленных требований кредиторов
        /// </summary>
        /// <param name="isBuilder">Процедура является процедурой застройщика</param>
        /// <returns>Словарь с соответствием кода очереди реестра требований РТК и кода очереди в сообщении ЕФРСБ о включении заявленных требований кредиторов</returns>
        private Dictionary<int, CreditorsDemandRegistered_Queues> GetQueueMap(bool isBuilder)
        {
            // The map is chosen per procedure, so builder and regular procedures can be handled in
            // the same run.
            return isBuilder ? builderQueueMap : queueMap;
        }

        /// <summary>
        /// Получает идентификаторы застройщиков
        /// </summary>
        /// <returns>Идентификаторы застройщиков</returns>
        private HashSet<Guid> LoadBuilderProcedureIds()
        {
            StringBuilder sql = new StringBuilder();
            sql.AppendLine("SELECT MP.manproc_id FROM ManagerProcedure MP ");
            sql.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
            sql.AppendLine("WHERE D.category = @builder_category");

            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sql.ToString();
            // Builders are recognised only by this exact category text.
            DBCommandsHelper.AddParameterWithValue(cmd, "@builder_category", DbType.String, "застройщик");

            HashSet<Guid> ids = new HashSet<Guid>();
            using (cmd)
            {
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    { 
                        // GetGuid requires a non-null Guid column value and throws otherwise.
                        Guid id = reader.GetGuid(0);
                        ids.Add(id);
                    }
                }
            }
            return ids;
        }

        /// <summary>
        /// Загружает данные о сообщениях ЕФРСБ о заявленных требованиях кредиторов
        /// </summary>
        /// <param name="debtorID">Идентификатор должника</param>
        /// <param name="procedureID">Идентификатор процедуры</param>
        /// <returns></returns>
        private List<JoinedRow> LoadDemandMessages(Guid debtorID, Guid procedureID)
        {
            // Загрузка входящих требований, сообщений ЕФРСБ
            StringBuilder sql = new StringBuilder();
            sql.AppendLine("SELECT ed.Id AS ed_id, ed.manager_procedure_id AS ed_manager_procedure_id, ed.item_id AS ed_item_id, ");
            sql.AppendLine("ed.date_need_occurrence AS ed_date_need_occurrence, ed.date_estimated AS ed_date_estimated, ");
            sql.AppendLine("em.message_number AS em_message_number, em.publish_date AS em_publish_date, em.message_guid AS em_message_guid, ");
            sql.AppendLine("em.body AS em_body, em.message_id AS em_message_id");
            sql.AppendLine("FROM ElrolorMessages AS em ");

            // The two tables are joined only by debtor_id. The procedure, the type and the date
            // conditions below are what narrow the pairing.
            sql.AppendLine("INNER JOIN EfrsbDemand AS ed ON em.debtor_id = ed.debtor_id ");
            sql.AppendLine("WHERE em.debtor_id = @debtor_id AND ed.debtor_id = @debtor_id ");
            sql.AppendLine("AND ed.manager_procedure_id = @manproc_id ");
            sql.AppendLine("AND ed.message_type = @ed_message_type AND em.message_type = @em_message_type ");
            // Both dates must be set. Otherwise the inclusive window comparison below could not be
            // applied.
            sql.AppendLine("AND ed.date_need_occurrence IS NOT NULL AND ed.date_estimated IS NOT NULL ");
            // Для поиска только необходимых сообщений ЕФРСБ добавляется условие фильтрации по дате
            if (DBCommandsHelper.IsMSAccess(connection))
            {
                // Публикация попадает между датами возникновения и оценочной
                sql.AppendLine("AND ed.date_need_occurrence <= DateValue(em.publish_date) AND DateValue(em.publish_date) <= ed.date_estimated ");
            }
            else if (DBCommandsHelper.IsPostgresql(connection))
            {
                // Публикация попадает между датами возникновения и оценочной
                sql.AppendLine("AND ed.date_need_occurrence <= (em.publish_date)::date AND (em.publish_date)::date <= ed.date_estimated ");
            }
            // Only demands that have no message number yet are loaded. Once UpdateDemand writes a
            // number, a later run leaves that demand alone.
            sql.AppendLine("AND (ed.message_number is null or '' = ed.message_number)");

            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sql.ToString();
            DBCommandsHelper.AddParameterWithValue(cmd, "@debtor_id", DbType.Guid, debtorID);
            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, procedureID);
            DBCommandsHelper.AddParameterWithValue(cmd, "@ed_message_type", DbType.Int32, DemandMessageLinker.EfrsbDemandMessageTypeCode);
            DBCommandsHelper.AddParameterWithValue(cmd, "@em_message_type", DbType.String, DemandMessageLinker.EfrsbDemandMessageType);

            List<JoinedRow> result = new List<JoinedRow>();

            Dictionary<int, ElrolorMessageRecord> messagesById = new Dictionary<int, ElrolorMessageRecord>();
            Dictionary<Guid, DemandRecord> demandsById = new Dictionary<Guid, DemandRecord>();

            try
            {
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Создание объекта для хранения строки данных
                            JoinedRow row = new JoinedRow();

                            // Загрузка данных для объекта с данными о невключённых требованиях
                            Guid demandId = this.Read<Guid>(reader, "ed_id");
                            // Rows repeat the same demand once per paired message. One shared
                            // DemandRecord per id keeps a single object, and it is the one later
                            // updated.
                            if (!demandsById.ContainsKey(demandId))
                            {
                                // Создание объекта для хранения данных о требовании РТК
                                DemandRecord demand = new DemandRecord();
                                demand.Id = demandId;
                                row.EfrsbDemandRow = demand;
                                demandsById.Add(demandId, demand);

                                demand.ManProcId = this.Read<Guid>(reader, "ed_manager_procedure_id");
                                demand.ItemId = this.Read<Guid>(reader, "ed_item_id");
                                demand.DateNeedOccurrence = this.Read<DateTime>(reader, "ed_date_need_occurrence");
                                demand.DateEstimated = this.Read<DateTime>(reader, "ed_date_estimated");
                            }
                            else
                            {
                                row.EfrsbDemandRow = demandsById[demandId];
                            }

                            // Загрузка данных для объекта с данными о сообщении ЕФРСБ
                            int messageId = this.Read<int>(reader, "em_message_id");
                            // One shared ElrolorMessageRecord per message id means ParsedData is
                            // filled once and seen by every group that references that message.
                            if (!messagesById.ContainsKey(messageId))
                            {
                                // Создание объекта для хранения данных о сообщении ЕФРСБ
                                ElrolorMessageRecord message = new ElrolorMessageRecord();
                                message.MessageId = messageId;
                                row.ElrolorMessagesRow = message;
                                messagesById.Add(messageId, message);

                                message.MessageId = this.Read<int>(reader, "em_message_id");
                                message.MessageNumber = this.Read<string>(reader, "em_message_number");
                                message.PublishDate = this.Read<DateTime>(reader, "em_publish_date");
                                message.MessageGUID = this.Read<Guid?>(reader, "em_message_guid");
                                message.Body = this.Read<string>(reader, "em_body");
                            }
                            else
                            {
                                row.ElrolorMessagesRow = messagesById[messageId];
                            }

                            result.Add(row);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                // The message is wrapped with the procedure id. The caller's per-procedure catch
                // reports it and continues with the next procedure.
                throw new ApplicationException(string.Format("Ошибка при загрузке сведений о сообщениях ЕФРСБ о включении требований, для учёта, по процедуре {0}.", procedureID), ex);
            }
        }

        /// <summary>
        /// Загружает сведения о требованиях РТК кредиторов для сравнения со сообщениями ЕФРСБ
        /// </summary>
        /// <param name="procedureId">Идентификатор процедуры</param>
        /// <returns>Cписок требований РТК с необходимой информацией для учёта сообщений ЕФРСБ</returns>
        private List<CreditorClaim> LoadClaims(Guid procedureId)
        {
            // Загрузка требований РТК
            StringBuilder sql = new StringBuilder();
            sql.AppendLine("SELECT CC.claim_id, CR.registry_id, C.contact_id, ");
            sql.AppendLine("CC.claim_sum, CC.date_in, CC.receipt_date, C.inn, C.ogrn, ");
            sql.AppendLine("C.lastname, C.firstname, C.middlename, C.type_id, CR.queue, CR.part ");
            sql.AppendLine("FROM (CreditorClaim CC ");
            sql.AppendLine("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
            sql.AppendLine("INNER JOIN Contact C ON C.contact_id = CR.contact_id ");
            // This list is the union of the keys of both queue maps, so every loaded claim can
            // have a mapped code in at least one map.
            sql.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (1, 2, 3, 10, 41, 42, 43, 44, 50) ");
            // Only root claims are loaded, meaning claim_id equals root_id. Status must not be 1,
            // and the claim must be included, dated and not denied.
            sql.AppendLine("AND CC.root_id = CC.claim_id AND (CC.status IS NULL OR CC.status <> 1) ");
            sql.AppendLine("AND CC.include = TRUE AND CC.date_in IS NOT NULL AND CC.is_denied = FALSE");

            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sql.ToString();
            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, procedureId);

            List<CreditorClaim> result = new List<CreditorClaim>();
            try
            {
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Создание и заполнение объекта данных требования с кредитором
                            CreditorClaim claim = new CreditorClaim();
                            Guid typeId = Guid.Empty;
                            string lastName = "", firstName = "", middleName = "";
                            // Missing values fall back to the given defaults: Guid.Empty, 0, null
                            // or an empty string.
                            claim.ClaimId = this.Read<Guid>(reader, "claim_id", Guid.Empty);
                            claim.RegistryId = this.Read<Guid>(reader, "registry_id", Guid.Empty);
                            claim.ContactId = this.Read<Guid>(reader, "contact_id", Guid.Empty);
                            claim.ClaimSum = this.Read<decimal>(reader, "claim_sum", 0);
                            claim.DateIn = this.Read<DateTime?>(reader, "date_in", null);
                            claim.ReceiptDate = this.Read<DateTime?>(reader, "receipt_date", null);

                            claim.CreditorINN = this.Read<string>(reader, "inn", "");
                            claim.CreditorOGRN = this.Read<string>(reader, "ogrn", "");
                            lastName = this.Read<string>(reader, "lastname", "");
                            firstName = this.Read<string>(reader, "firstname", "");
                            middleName = this.Read<string>(reader, "middlename", "");
                            typeId = this.Read<Guid>(reader, "type_id", Guid.Empty);
                            // For non-person contacts, CreditorName holds only the lastname
                            // column.
                            claim.IsPerson = typeId == personContactTypeId;
                            if (claim.IsPerson)
                                claim.CreditorName = this.GetFullName(lastName, firstName, middleName);
                            else
                                claim.CreditorName = lastName;

                            // A null queue leaves Queue at 0, which is not a key of either map.
                            object queue = reader["queue"];
                            if (!DBCommandsHelper.IsDbNull(queue))
                                claim.Queue = Convert.ToInt32(queue);

                            result.Add(claim);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                // The message is wrapped with the procedure id, just like the message load above.
                throw new ApplicationException(string.Format("Ошибка при загрузке требований РТК по процедуре {0}.", procedureId), ex);
            }
        }

        /// <summary>
        /// Получает ФИО кредитора
        /// </summary>
        /// <param name="lastname">Фамилия</param>
        /// <param name="firstname">Имя</param>
        /// <param name="middlename">Отчество</param>
        /// <returns>ФИО кредитора</returns>
        private string GetFullName(string lastname, string firstname, string middlename)
        {
            // Only the outer spaces are trimmed. Last name "L", first name "F" and an empty middle
            // name give "L F". With an empty first name, last name "L" and middle name "M" give "L
            // M", with two inner spaces.
            return string.Format("{0} {1} {2}", lastname, firstname, middlename).Trim();
        }

        /// <summary>
        /// Обновляет данные во входящих данных для сообщений о заявленных требований
        /// </summary>
        /// <param name="messages">Список сообщений ЕФРСБ о включенных требованиях</param>
        private void ParseMessages(IEnumerable<ElrolorMessageRecord> messages)
        {
            foreach (ElrolorMessageRecord message in messages)
            {
                try
                {
                    // Сообщение ЕФРСБ будет парситься во второй раз, если была ошибка при заполнении DsoData значением 
                    if (message.ParsedData == null)
                    {
                        // Выполнение парсинга сообщения ЕФРСБ о заявленных требованиях
                        message.ParsedData = EfrsbMessageParseHelper.GetCreditorsDemandRegisteredMessage(message.Body);
                    }
                }
                catch (Exception ex)
                {
                    DemandMessageLinker.log.ErrorFormat("Ошибка при парсинге сообщения ЕФСРБ №{0}: {1}", message.MessageId, ex.Message);
                }
            }
        }

        /// <summary>
        /// Выполняет поиск информации о публикации сообщения ЕФРСБ, которую необходимо установить для невключённых требований кредиторов
        /// </summary>
        /// <param name="debtorDemand">Данные о требовании РТК</param>
        /// <param name="isBuilder">Процедура является процедурой застройщика</param>
        /// <param name="messageRows">Сведения о сообщениях для поиска сообщения, информация о которо необходима для невключенного требования кредитора</param>
        /// <returns>Словарь с информацией о публикации сообщения ЕФРСБ</returns>
        private Dictionary<int, ElrolorMessageRecord> FindMatchingMessages(CreditorClaim debtorDemand, bool isBuilder, IEnumerable<ElrolorMessageRecord> messageRows)
        {
            // Определение соответствия кода очереди рестра и кода сообщений ЕФРСБ для типа процедуры
            Dictionary<int, CreditorsDemandRegistered_Queues> map = this.GetQueueMap(isBuilder);

            // Создание объекта для вывода найденных сообщений
            Dictionary<int, ElrolorMessageRecord> found = new Dictionary<int, ElrolorMessageRecord>();

            // Перебор сообщений для выполнения поиска
            foreach (ElrolorMessageRecord message in messageRows)
            {
                // Messages that failed to parse cannot be matched and are ignored.
                if (message.ParsedData == null)
                    continue;
                // A message already accepted is not scanned again.
                if (found.ContainsKey(message.MessageId))
                    continue;

                // Парсинг данных во сообщении ЕФРСБ о включении заявленных требований кредиторов
                CreditorsDemandRegistered_MessageData data = message.ParsedData;
                CreditorsDemandRegistered_Demand[] demands = data.MessageInfo.CreditorsDemandRegistered.Demands;

                // Перебор требований во входящих данных
                foreach (CreditorsDemandRegistered_Demand demand in demands)
                {
                    CreditorsDemandRegistered_Queues queue = 0;
                    // When the claim's queue is not a key in the map, TryGetValue leaves the value
                    // at 0.
                    map.TryGetValue(debtorDemand.Queue, out queue);

                    // Проверка подходит ли сообщение понятие включения требования в реестр
                    if (demand.Queue == null || queue != demand.Queue.CodeValue)
                        continue;
                    // The notice's registration date is reduced to the date, but DateIn is
                    // compared as stored. A DateIn that carries a time of day therefore never
                    // matches.
                    if (debtorDemand.DateIn.HasValue && demand.DateRegistered.HasValue && demand.DateRegistered.Value.Date == debtorDemand.DateIn.Value)
                    {
                        // Проверка кредитора
                        Participant creditor = demand.Creditor;
                        // One matching creditor entry is enough to accept the whole message for
                        // this claim.
                        if (this.IsSameCreditor(creditor, debtorDemand) && !found.ContainsKey(message.MessageId))
                        {
                            found.Add(message.MessageId, message);
                        }
                    }
                }
            }
            return found;
        }

        /// <summary>
        /// Выполняет поиск кредитора в списке кредиторов сообщения ЕФРСБ
        /// </summary>
        /// <param name="creditor">Кредитор из сообщения о включении заявленных требований</param>
        /// <param name="claim">Данные требования РТК</param>
        /// <returns>Результат проверки наличия кредитора в сообщении ЕФРСБ</returns>
        private bool IsSameCreditor(Participant creditor, CreditorClaim claim)
        {
            // Identifiers are tried in this order: INN, then OGRN, then OGRNIP. OGRNIP is compared
            // against the claim's OGRN column. An empty value in the notice never matches, even
            // when the claim's value is empty too.
            if (!string.IsNullOrEmpty(creditor.Inn) && creditor.Inn == claim.CreditorINN)
                return true;
            else if(!string.IsNullOrEmpty(creditor.Ogrn) && creditor.Ogrn == claim.CreditorOGRN)
                return true;
            else if (!string.IsNullOrEmpty(creditor.Ogrnip) && creditor.Ogrnip == claim.CreditorOGRN)
                return true;
            else if (creditor.Fio != null && claim.IsPerson)
            {
                Fio fio = creditor.Fio;
                string name = this.GetFullName(fio.LastName, fio.FirstName, fio.MiddleName);
                if (name == claim.CreditorName)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Выполняет обновление информации о требовании РТК в БД Протокола
        /// </summary>
        /// <param name="row">Данные требования РТК</param>
        private void UpdateDemand(DemandRecord row)
        {
            StringBuilder sql = new StringBuilder();
            sql.AppendLine("UPDATE EfrsbDemand ");
            sql.AppendLine("SET message_number=@message_number, message_date=@message_date, message_efrsb_identity=@message_efrsb_identity ");
            sql.AppendLine("WHERE id=@id");

            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sql.ToString();
            DBCommandsHelper.AddParameterWithValue(cmd, "@message_number", DbType.Int32, row.MessageNumber);
            // DbValue is applied to the nullable date and identifier before they are passed as
            // parameters.
            DBCommandsHelper.AddParameterWithValue(cmd, "@message_date", DbType.DateTime, DBCommandsHelper.DbValue(row.MessageDate));
            DBCommandsHelper.AddParameterWithValue(cmd, "@message_efrsb_identity", DbType.Guid, DBCommandsHelper.DbValue(row.MessageEfrsbIdentify));
            DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, row.Id);
            try
            {
                using (cmd)
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // The error is logged at debug level and then rethrown. This class opens no
                // transaction, so updates already made for earlier demands of the same procedure
                // stay written.
                DemandMessageLinker.log.DebugFormat("Ошибка при обновлении сведений о сообщениях ЕФРСБ (EfrsbDemand) по идентификатору {0}. (Номер сообщения: {1}, Дата публикации: {2:dd.MM.yyyy}, GUID: {3}, Текст ошибки: \"{4}\".", row.Id, row.MessageNumber, row.MessageDate, row.MessageEfrsbIdentify, ex.Message);
                throw new ApplicationException(string.Format("Ошибка при обновлении сведений о сообщениях ЕФРСБ (EfrsbDemand) по идентификатору {0}.", row.Id), ex);
            }
        }

        /// <summary>
        /// Загружает значение для указанного поля и приводит его к заданному тиму
        /// </summary>
        /// <typeparam name="T">Тип данных поля</typeparam>
        /// <param name="reader">IDataReader с данными</param>
        /// <param name="fieldName">Названия поля</param>
        /// <param name="defVal">Значение по умолчанию</param>
        /// <returns>Значение поля</returns>
        private T Read<T>(IDataReader reader, string fieldName, T defVal = default(T))
        {
            // When no default is passed, default(T) is used, for example Guid.Empty for Guid or
            // null for string.
            return DBCommandsHelper.ReadOrDefault<T>(reader, fieldName, defVal);
        }

        /// <summary>
        /// Строка с данными для учёта объявлений ЕФРСБ о включённых в РТК требований
        /// </summary>
        private class JoinedRow
        {
            /// <summary>
            /// Данные об объявлениях ЕФРСБ о требованиях кредиторов
            /// </summary>
            public ElrolorMessageRecord ElrolorMessagesRow { get; set; }

            /// <summary>
            /// Данные требования РТК для учёта
            /// </summary>
            public DemandRecord EfrsbDemandRow { get; set; }
        }

        /// <summary>
        /// Данные сообщения ЕФРСБ о включении требования кредитора в реестры для учёта
        /// </summary>
        private class ElrolorMessageRecord
        {
            /// <summary>
            /// Идентификатор публикации
            /// </summary>
            public int MessageId { get; set; }

            /// <summary>
            /// Дата публикации
            /// </summary>
            public DateTime PublishDate { get; set; }
            
            /// <summary>
            /// Содержимое сообщения ЕФРСБ
            /// </summary>
            public string Body { get; set; }

            /// <summary>
            /// Номер сообщения для публикации
            /// </summary>
            public string MessageNumber { get; set; }

            /// <summary>
            /// GUID для сообщения для публикации
            /// </summary>
            public Guid? MessageGUID { get; set; }

            /// <summary>
            /// Разобранные данные сообщения ЕФРСБ
            /// </summary>
            public CreditorsDemandRegistered_MessageData ParsedData { get; set; }
        }

        /// <summary>
        /// Данные о требовании кредитора РТК
        /// </summary>
        private class DemandRecord
        {
            /// <summary>
            /// Идентификатор строки
            /// </summary>
            public Guid Id { get; set; }

            /// <summary>
            /// Идентификатор объявления требования кредитора
            /// </summary>
            public Guid ItemId { get; set; }

            /// <summary>
            /// Номер сообщения ЕФРСБ
            /// </summary>
            public int MessageNumber { get; set; }

            /// <summary>
            /// Дата публикации
            /// </summary>
            public DateTime? MessageDate { get; set; }

            /// <summary>
            /// Идентификатор объявления ЕФРСБ о требованиях кредиторов
            /// </summary>
            public Guid? MessageEfrsbIdentify { get; set; }

            /// <summary>
            /// Дата именного возникновения обязательства
            /// </summary>
            public DateTime? DateNeedOccurrence { get; set; }

            /// <summary>
            /// Дата установления в качестве оценочной
            /// </summary>
            public DateTime? DateEstimated { get; set; }

            /// <summary>
            /// Идентификатор процедуры
            /// </summary>
            public Guid ManProcId { get; set; }
        }

        /// <summary>
        /// Строка с данными реестра требований кредиторов РТК
        /// </summary>
        private class CreditorClaim
        {
            /// <summary>
            /// Тривиальный конструктор
            /// </summary>
            public CreditorClaim()
            {
            }

            /// <summary>
            /// Идентификатор требования РТК
            /// </summary>
            public Guid ClaimId { get; set; }

            /// <summary>
            /// Идентификатор реестра РТК
            /// </summary>
            public Guid RegistryId { get; set; }

            /// <summary>
            /// Идентификатор контрагента
            /// </summary>
            public Guid ContactId { get; set; }

            /// <summary>
            /// Требуемая сумма
            /// </summary>
            public decimal ClaimSum { get; set; }

            /// <summary>
            /// Дата включения
            /// </summary>
            public DateTime? DateIn { get; set; }

            /// <summary>
            /// ИНН кредитора  требования
            /// </summary>
            public string CreditorINN { get; set; }

            /// <summary>
            /// ОГРН кредитора требования
            /// </summary>
            public string CreditorOGRN { get; set; }

            /// <summary>
            /// ФИО кредитора
            /// </summary>
            public string CreditorName { get; set; }

            /// <summary>
            /// Является физическим лицом
            /// </summary>
            public bool IsPerson { get; set; }

            /// <summary>
            /// Дата получения
            /// </summary>
            public DateTime? ReceiptDate { get; set; }

            /// <summary>
            /// Код очереди из реестра требований кредиторов
            /// </summary>
            public int Queue { get; set; }
        }
    }
}
